' Lets a user view, edit and test the proxy and network settings used to reach the control panel
' web service. Values flow from SelnoTix.Legacy.PPS2CBSettings into the ProxySettings working copy
' and then into the controls; on the button click they flow back from the controls through the
' working copy into PPS2CBSettings before a connection test. Each successful test snapshots the
' working copy, and a failed test after such a snapshot restores, saves and retests it. Which
' inputs are editable follows the selected proxy radio button.
Imports ASConfigurations
Imports ASWebServices.CrewBriefingWS
Imports ErrorHandler.ErrorHandler
Imports System.Text
Imports SelnoTix.Foundation.ASWebServices

Public Class ProxyServer
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    ''' <summary>
    ''' Working copy that sits between the controls and PPS2CBSettings; it is replaced by a clone of
    ''' OldProxySettings when a retry reverts.
    ''' </summary>
    Private MyProxySettings As ProxySettings = New ProxySettings
    ''' <summary>
    ''' Last settings that passed TestConnect, or Nothing until a test succeeds; taken with Clone so
    ''' later edits to the working copy go to a separate object.
    ''' </summary>
    Private OldProxySettings As ProxySettings
    ''' <summary>
    ''' Written only by TestConnect, which reports its outcome here.
    ''' </summary>
    Private ConnectionSucceeded As Boolean = False
    Private CurrentlyConnectedText As String = "You are currently connected.  Your proxy settings seems to be correct"
    Private NotConnectedText As String = "You are not connected to Northwind Flight Services.  If you should be connected at this time, then please contact your network administrator to edit Proxy/Network settings."

    Private Sub ProxyServer_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ' The combo must be filled before InitProxySettings sets its SelectedIndex, otherwise that
        ' assignment throws and is swallowed.
        InitAutoProxyTypeComboBox()
        LoadProxySettings()
        InitProxySettings()

        'Check if it is possible to connect to server and update test result
        Application.DoEvents()
        ' The message box is modal, so the test starts only after it is dismissed; the DoEvents
        ' calls let the form repaint around it.
        MsgBox("Testing connection", MsgBoxStyle.Exclamation, "PLEASE WAIT")
        Application.DoEvents()

        TestConnect()

        'Temporary save current settings.
        If ConnectionSucceeded Then OldProxySettings = CType(MyProxySettings.Clone, ProxySettings)

        'Display CP version
        Dim txt As String = WebServiceFactoryFacade.GetControlPanelService.ControlPanelServiceEndpoint
        ' Strips the host, the configured HTTP path and the service file name, leaving whatever
        ' lies between them as the version text.
        txt = txt.Replace("http://www.flightdocs.example/", "")
        txt = txt.Replace(SelnoTix.Legacy.PPS2CBSettings.HTTPPath, "")
        txt = txt.Replace("/ControlPanel.asmx", "")
        LabelWSVersion.Text = txt
    End Sub

    Private Sub InitProxySettings()
        Try
            ' Any exception here skips the rest of the assignments, leaving those controls at
            ' their previous values.
            RadioAuto.Checked = MyProxySettings.AutoProxy
            RadioNo.Checked = MyProxySettings.NoProxy
            RadioYes.Checked = MyProxySettings.SpecificProxy
            TextBoxHTTPServer.Text = MyProxySettings.HttpPath
            ' TrackBarTimeout accepts only 3000 to 60000 ms; an IpTimeOut outside that range
            ' is limited to the nearest end of the trackbar range.
            TrackBarTimeout.Value = Math.Min(TrackBarTimeout.Maximum, Math.Max(TrackBarTimeout.Minimum, MyProxySettings.IpTimeOut))
            TextAddress.Text = MyProxySettings.ProxyAddress
            TextPort.Text = MyProxySettings.ProxyPort
            TextUser.Text = MyProxySettings.ProxyUsername
            TextPassword.Text = MyProxySettings.ProxyPassword
            CheckAuth.Checked = MyProxySettings.ProxyAuth
            ' The index maps correctly only while the enum values match their positions in the
            ' list built by InitAutoProxyTypeComboBox.
            cmbAutoProxyType.SelectedIndex = CInt(MyProxySettings.AutoProxySetting)

        Catch
        End Try

    End Sub

    Private Sub LoadProxySettings()
        Try

            MyProxySettings.UseProxy = SelnoTix.Legacy.PPS2CBSettings.UseProxy
            MyProxySettings.HttpPath = SelnoTix.Legacy.PPS2CBSettings.HTTPPath
            MyProxySettings.IpTimeOut = SelnoTix.Legacy.PPS2CBSettings.IPTimeout
            MyProxySettings.ProxyAddress = SelnoTix.Legacy.PPS2CBSettings.ProxyAddress
            MyProxySettings.ProxyPort = SelnoTix.Legacy.PPS2CBSettings.ProxyPort
            MyProxySettings.ProxyUsername = SelnoTix.Legacy.PPS2CBSettings.ProxyUser
            ' An empty stored user name shows as "username" and is saved as such on the next click
            ' unless edited.
            If MyProxySettings.ProxyUsername = "" Then MyProxySettings.ProxyUsername = "username"

            MyProxySettings.ProxyPassword = SelnoTix.Legacy.PPS2CBSettings.ProxyPassword
            MyProxySettings.AuthProxy = SelnoTix.Legacy.PPS2CBSettings.ProxyAuth
            MyProxySettings.UseSystemProxy = SelnoTix.Legacy.PPS2CBSettings.UseSystemProxy

        Catch
        End Try

    End Sub

    Private Sub Radio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioYes.CheckedChanged,
        RadioNo.CheckedChanged, RadioDefault.CheckedChanged, RadioAuto.CheckedChanged

        ' User and password are editable only for a specific proxy with authentication checked;
        ' address and port for a specific proxy; the type combo only for the auto option.
        TextUser.Enabled = (RadioYes.Checked And CheckAuth.Checked)
        TextPassword.Enabled = (RadioYes.Checked And CheckAuth.Checked)
        TextAddress.Enabled = (RadioYes.Checked)
        TextPort.Enabled = (RadioYes.Checked)
        CheckAuth.Enabled = RadioYes.Checked
        cmbAutoProxyType.Enabled = RadioAuto.Checked

    End Sub

    ''' <summary>
    ''' Re-applies the same user and password rule when only the checkbox changes, since no radio
    ''' event fires then.
    ''' </summary>
    Private Sub CheckAuth_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckAuth.CheckedChanged
        TextUser.Enabled = (RadioYes.Checked And CheckAuth.Checked)
        TextPassword.Enabled = (RadioYes.Checked And CheckAuth.Checked)
    End Sub

    Private Sub UiButton1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles UiButton1.Click
        Try
            Cursor = Cursors.WaitCursor

            ' kontakt fejl. her tjekkes om internet er forbundet.
            If SelnoTix.Legacy.Connectivity.Network.IsConnected Then
                lblNotConnected.Text = ""
                LabelMessage.Text = CurrentlyConnectedText
            Else
                lblNotConnected.Text = "There is no internet connection!"
            End If

            ' Controls are copied into the working copy and saved before testing, so the test runs
            ' with the new values.
            SetProxySettings()
            SaveProxySettings()
            Try
                TestConnect()

            Catch
            End Try
            ' A success replaces the fallback, so it always holds the most recently tested good
            ' settings.
            If ConnectionSucceeded Then OldProxySettings = CType(MyProxySettings.Clone, ProxySettings)

            'Check if connection succeeded.
            'If not and a old valid proxy setting exists, then try that old proxy setting and try again.
            If ConnectionSucceeded = False AndAlso Not OldProxySettings Is Nothing Then
                ' The failed values saved above are overwritten by the fallback, which is also
                ' pushed back into the controls before the retest.
                MyProxySettings = CType(OldProxySettings.Clone, ProxySettings)
                SaveProxySettings()
                InitProxySettings()
                Try
                    TestConnect()
                Catch
                End Try

            End If

            ' Labels are refreshed after a possible revert; when the retest also fails,
            ' LabelMessage keeps the failure text TestConnect set.
            If SelnoTix.Legacy.Connectivity.Network.IsConnected Then
                lblNotConnected.Text = ""
                If ConnectionSucceeded Then LabelMessage.Text = CurrentlyConnectedText
            Else
                lblNotConnected.Text = "There is no internet connection!"
            End If
        Finally
            ' Restoring the cursor in Finally keeps it from staying busy if anything above throws.
            Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub SetProxySettings()
        Try
            ' check status and set proper option and username password state
            If RadioAuto.Checked Then MyProxySettings.UseProxy = ProxySettings.ProxyOptions.AUTO.ToString()
            If RadioNo.Checked Then MyProxySettings.UseProxy = ProxySettings.ProxyOptions.NO.ToString()
            If RadioYes.Checked Then MyProxySettings.UseProxy = ProxySettings.ProxyOptions.YES.ToString()

            MyProxySettings.AuthProxy = IIf(CheckAuth.Checked, ProxySettings.ProxyAuthOptions.YES.ToString(), ProxySettings.ProxyAuthOptions.NO.ToString())
            MyProxySettings.ProxyAddress = TextAddress.Text
            MyProxySettings.ProxyPort = TextPort.Text
            MyProxySettings.ProxyUsername = TextUser.Text
            MyProxySettings.ProxyPassword = TextPassword.Text
            MyProxySettings.IpTimeOut = TrackBarTimeout.Value
            MyProxySettings.HttpPath = TextBoxHTTPServer.Text
            ' System proxy is YES only when the combo text equals the System name of
            ' AutoProxySettings.
            MyProxySettings.UseSystemProxy = IIf(cmbAutoProxyType.Text = ProxySettings.AutoProxySettings.System.ToString, ProxySettings.SystemProxyOptions.YES.ToString, ProxySettings.SystemProxyOptions.NO.ToString)

        Catch
        End Try
    End Sub

    Private Sub InitAutoProxyTypeComboBox()
        Try
            ' Names are added in enum declaration order, which InitProxySettings relies on when it
            ' selects by index.
            Dim s As String() = [Enum].GetNames(GetType(ProxySettings.AutoProxySettings))
            For Each tmp As String In s
                cmbAutoProxyType.Items.Add(tmp)
            Next
            cmbAutoProxyType.SelectedIndex = 0
        Catch
        End Try
    End Sub

    Private Sub SaveProxySettings()
        Try
            ' Pushes the working copy into the stored settings that the web service calls read
            ' from.
            SelnoTix.Legacy.PPS2CBSettings.UseProxy = MyProxySettings.UseProxy
            SelnoTix.Legacy.PPS2CBSettings.ProxyAuth = MyProxySettings.AuthProxy
            SelnoTix.Legacy.PPS2CBSettings.ProxyAddress = MyProxySettings.ProxyAddress
            SelnoTix.Legacy.PPS2CBSettings.ProxyPort = MyProxySettings.ProxyPort
            SelnoTix.Legacy.PPS2CBSettings.ProxyUser = MyProxySettings.ProxyUsername
            SelnoTix.Legacy.PPS2CBSettings.ProxyPassword = MyProxySettings.ProxyPassword
            SelnoTix.Legacy.PPS2CBSettings.IPTimeout = MyProxySettings.IpTimeOut
            SelnoTix.Legacy.PPS2CBSettings.HTTPPath = MyProxySettings.HttpPath
            SelnoTix.Legacy.PPS2CBSettings.UseSystemProxy = MyProxySettings.UseSystemProxy
        Catch

        End Try

    End Sub

    Private Function TestConnect() As Boolean
        Try

            WebServiceFactoryFacade.GetControlPanelService.TestConnect()
            ' Reached only if the call returns without throwing; any exception marks the
            ' connection as failed.
            ConnectionSucceeded = True
            LabelMessage.Text = CurrentlyConnectedText
            ' Light yellow (255, 255, 192) marks success; the failure branch uses light red (255,
            ' 192, 192).
            LabelMessage.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
            MsgBox(CurrentlyConnectedText, MsgBoxStyle.Information, "Test")
        Catch ex As Exception
            ConnectionSucceeded = False
            LabelMessage.Text = NotConnectedText
            ' The failure text and the exception are passed on to the shared error handler.
            CatchError(LabelMessage.Text, ex)
            LabelMessage.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        End Try
    End Function

    Private Sub LabelWSVersion_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LabelWSVersion.Click
        Dim s As New StringBuilder
        Try
            ' Produces "Webservices: " followed by two line breaks, and the replacements below run
            ' on that text.
            s.AppendFormat("{0}{1}{1}", "Webservices: ", vbCrLf)
            s = s.Replace(".asmx", "")
            s = s.Replace("http://", "")
            s = s.Replace("www.flightdocs.example", "")
            MsgBox(s.ToString, MsgBoxStyle.OkOnly)
        Catch
        End Try
    End Sub

End Class
