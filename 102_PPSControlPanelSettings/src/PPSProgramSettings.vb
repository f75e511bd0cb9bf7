' Windows form that shows the PPS program settings in a property grid and saves them when asked.
' On load it picks a user, builds the settings object for that user, loads it and binds it to the
' grid, so grid edits change that same object, which the Save button later saves. Each handler
' shows any exception in a message box rather than letting it escape.
Imports System.Windows.Forms
Imports SelnoTix.Legacy
Imports ASConfigurations

Public Class PPSProgramSettings
    Private StopPPSSearch As Boolean = False
    Private PPSSettings As clsPPSSettings
    Private pPPSFileName As String

    ''' <summary>
    ''' A caller may set this before the form loads; if it is left as Nothing, the Load handler
    ''' fills it from PPS2CBSettings.
    ''' </summary>
    Public CurrentUser As ASInterfaces.UserInterfaces.IUser

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Property PPSFileName As String
        Get
            Return pPPSFileName
        End Get
        Set(ByVal value As String)
            pPPSFileName = value
        End Set
    End Property

    Private Sub PPSProgramSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If CurrentUser Is Nothing Then
                CurrentUser = PPS2CBSettings.GetCurrentUser
            End If
            PPSSettings = New clsPPSSettings(CurrentUser)
            LoadPPSSettings()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' PPSSettings must already be built by the Load handler. Values are loaded before the object
    ''' is bound so the grid shows the loaded values.
    ''' </summary>
    Private Sub LoadPPSSettings()
        Try
            PPSSettings.Load()
            PropertyGrid1.SelectedObject = PPSSettings
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub

    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        Try
            ' Tabs are matched by name. Any tab other than the PPS8 settings tab gets the search
            ' instructions.
            If TabControl1.SelectedTab.Name = tabPPS8Settings.Name Then
                Label25.Text = "Settings for the PPS main program."
            Else
                Label25.Text = "Press ""Search for PPS"" to search for PPS programs on your local and network drives.  Once the PPS program you use is found, click on it to let PPSTray know what PPS program you use."
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Closes without calling Save, so grid edits are not saved.
    ''' </summary>
    Private Sub btnCancelPPSSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelPPSSettings.Click
        Try

            Me.Close()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try

    End Sub
    Private Sub btnSavePPSSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSavePPSSettings.Click
        Try

            ' A success message appears only when Save returns True; False gives no feedback.
            If PPSSettings.Save Then
                MsgBox("Settings saved")
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub

End Class
