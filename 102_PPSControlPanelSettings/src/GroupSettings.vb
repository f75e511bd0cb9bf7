' Group-mode settings page with three modes: none, or one of two group modes. The choice is
' recorded only by which of two marker files exists. On load, the combo box is set from whichever
' marker is present, and the HandleEvents flag keeps the change handler from acting on that.
' Afterwards, choosing mode 1 or 2 asks the control panel web service for the account's group
' name, confirms with the user and writes that name into the matching marker file. Mode 2 also
' shows buttons to run a group upload now or to schedule it.
Imports SelnoTix.Legacy
Imports SelnoTix.Foundation.ASWebServices.Interfaces
Imports SelnoTix.Foundation.ASWebServices

Public Class GroupSettings

    ''' <summary>
    ''' Gate for UiComboBoxGroupMode_SelectedIndexChanged. It must be False whenever code rather
    ''' than the user sets the selected index, or the marker files would be rewritten or deleted.
    ''' </summary>
    Private HandleEvents As Boolean = False
    Private MyService As IControlPanelService


    Private Sub GroupSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The service must be set before HandleEvents becomes True, because the handler for modes
        ' 1 and 2 calls it.
        MyService = WebServiceFactoryFacade.GetControlPanelService

        SetGroupUI()
        ' Turned on only after SetGroupUI, so the index set during load is not treated as a user
        ' choice.
        HandleEvents = True
        LabelPPSProgram.Text = PPS2CBSettings.AssetsDir(Nothing)
        LabelPPSUser.Text = PPS2CBSettings.PPSName(PPS2CBSettings.GetCurrentAccount())
    End Sub

    ''' <summary>
    ''' Maps the marker files to a combo index. The GroupClnFilePath marker is checked first, so if
    ''' both exist the page shows mode 1 and leaves control visibility as it is. Only the
    ''' GroupSrvFilePath marker reveals the server-option controls, and no marker gives mode 0.
    ''' </summary>
    Private Sub SetGroupUI()
        If System.IO.File.Exists(MFileLocationsManager.Instance.GroupClnFilePath) Then
            UiComboBoxGroupMode.SelectedIndex = 1
            Exit Sub
        End If
        If System.IO.File.Exists(MFileLocationsManager.Instance.GroupSrvFilePath) Then
            UiComboBoxGroupMode.SelectedIndex = 2
            LabelGroupServerOptions.Visible = True
            ButtonCreateGroupSchedule.Visible = True
            ButtonGroupUpload.Visible = True
            Exit Sub
        End If
        UiComboBoxGroupMode.SelectedIndex = 0
        HandleEvents = True
    End Sub

    ''' <summary>
    ''' Removes both markers so that at most one mode stays on record. Each delete is skipped when
    ''' its file is absent.
    ''' </summary>
    Private Sub DeleteGroupFiles()
        If System.IO.File.Exists(MFileLocationsManager.Instance.GroupClnFilePath) Then
            System.IO.File.Delete(MFileLocationsManager.Instance.GroupClnFilePath)
        End If
        If System.IO.File.Exists(MFileLocationsManager.Instance.GroupSrvFilePath) Then
            System.IO.File.Delete(MFileLocationsManager.Instance.GroupSrvFilePath)
        End If
    End Sub

    Private Sub ButtonGroupUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonGroupUpload.Click
        ' Any exception from starting the upload is reported to the user as a blocked component
        ' instead of being passed on.
        Try
            Programs.StartGroupUpload()
        Catch ex As Exception
            MessageBox.Show("The component was is not installed or you do not have permission to use it.", "Component blocked", MessageBoxButtons.OK)
        End Try
    End Sub

    Private Sub ButtonCreateGroupSchedule_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCreateGroupSchedule.Click
        ' Registers a scheduled task named PPS Group Upload that points at the group upload
        ' executable, then tells the user where to manage it.
        Schedule.CreateSchedule("PPS Group Upload", 30, False, MFileLocationsManager.Instance.GroupUploadExeFilePath, "GROUP", "PPS Group upload")

        MsgBox("You can manage the schedule from 'Scheduled Tasks' in the Control Panel in Windows", , "GROUP UPLOAD Schedule created")
    End Sub

    Private Sub UiComboBoxGroupMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UiComboBoxGroupMode.SelectedIndexChanged
        If HandleEvents = False Then Exit Sub
        Select Case UiComboBoxGroupMode.SelectedIndex
            Case 0
                ' Mode 0 needs no service call. It clears both markers and hides the server-option
                ' controls.
                DeleteGroupFiles()
                LabelGroupServerOptions.Visible = False
                ButtonCreateGroupSchedule.Visible = False
                ButtonGroupUpload.Visible = False
            Case 1
                Dim mResultDrawingAdvanceChecked As DataSet = MyService.GetGroupInfo(PPS2CBSettings.Username(PPS2CBSettings.GetCurrentAccount), PPS2CBSettings.Password(PPS2CBSettings.GetCurrentAccount))
                Dim mBackupName As String
                Try
                    ' The group name is the first cell of the first table. A missing table, an
                    ' empty table or any other failure here becomes an empty name, which the check
                    ' below rejects without touching any file.
                    mBackupName = mResultDrawingAdvanceChecked.Tables(0).Rows(0).Item(0)
                Catch ex As Exception
                    mBackupName = ""
                End Try
                If mBackupName = "" Then
                    MsgBox("No group functionality on your username, please contact Northwind Systems")
                Else
                    Dim mRet As Integer
                    mRet = MsgBox("This option will overwrite data in your pps installation with data produced at a remote pps installation. Continue?", MsgBoxStyle.YesNo, "WARNING")
                    If mRet = MsgBoxResult.Yes Then
                        DeleteGroupFiles()
                        ' The marker holds the name plus a .ZIP suffix; for example, a group name
                        ' GRP1 is stored as GRP1.ZIP.
                        System.IO.File.WriteAllText(MFileLocationsManager.Instance.GroupClnFilePath, mBackupName & ".ZIP")
                        LabelGroupServerOptions.Visible = False
                        ButtonCreateGroupSchedule.Visible = False
                        ButtonGroupUpload.Visible = False
                    Else
                        ' Restoring the saved mode with events off leaves both markers as they
                        ' are.
                        HandleEvents = False
                        SetGroupUI()
                        HandleEvents = True
                    End If
                End If
            Case 2
                Dim mResultDrawingAdvanceChecked As DataSet = MyService.GetGroupInfo(PPS2CBSettings.Username(PPS2CBSettings.GetCurrentAccount), PPS2CBSettings.Password(PPS2CBSettings.GetCurrentAccount))
                Dim mBackupName As String
                Try
                    mBackupName = mResultDrawingAdvanceChecked.Tables(0).Rows(0).Item(0)
                Catch ex As Exception
                    mBackupName = ""
                End Try
                If mBackupName = "" Then
                    MsgBox("No group functionality on your username, please contact Northwind Systems")
                Else
                    Dim mRet As Integer
                    mRet = MsgBox("This option will overwrite data in remote pps installation with data in your PPS installation.  Continue?", MsgBoxStyle.YesNo, "WARNING")
                    If mRet = MsgBoxResult.Yes Then
                        DeleteGroupFiles()
                        ' Unlike mode 1, the name is stored without a suffix (GRP1 stays GRP1),
                        ' and the upload controls are shown.
                        System.IO.File.WriteAllText(MFileLocationsManager.Instance.GroupSrvFilePath, mBackupName)
                        LabelGroupServerOptions.Visible = True
                        ButtonCreateGroupSchedule.Visible = True
                        ButtonGroupUpload.Visible = True
                    Else
                        ' Same rollback as in mode 1: the combo returns to the mode the markers
                        ' still record.
                        HandleEvents = False
                        SetGroupUI()
                        HandleEvents = True
                    End If
                End If
        End Select
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        ' Button1 can be clicked only while CheckBox1 is checked, and clicking it hides Panel1.
        Button1.Enabled = CheckBox1.Checked
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Panel1.Visible = False
    End Sub

    Private Sub Panel1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel1.Paint

    End Sub
End Class
