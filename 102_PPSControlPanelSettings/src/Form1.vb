' Hosts a settings control panel as an MDI parent: a button bar click or the first command-line
' argument either opens a child settings form or, for one item, starts another program. LoadForm
' gates each child on network status, admin rights and a validated account name, and keeps only
' one child open at a time. On load the form starts the application configuration, reads the
' logging flag and the current user, restores its window layout, and builds an account drop-down.
' It then validates the user through a web service, which sets PPSName and caches CBUserObject. A
' timer keeps the shared IsOnline flag in step with the network, picking another account rebuilds
' that state, and closing saves the window layout.
Imports System.IO
Imports Janus.Windows
Imports SelnoTix.Legacy
Imports Microsoft.Win32
Imports ASInterfaces.UserInterfaces
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.Foundation.ASWebServices.CrewBriefingUserServiceReference


Public Class Form1

  ''' <summary>
  ''' Shared cache of the server-side user record. LoadForm and InitiatePPSEnvironment fill it,
  ''' ChangeCredentials clears it, and the admin checks read it; Nothing means no lookup has
  ''' succeeded.
  ''' </summary>
  Shared CBUserObject As CrewBriefingUserServiceReference.CBUser = Nothing
  ''' <summary>
  ''' While this stays False and a local settings password is configured, every activation of the
  ''' form opens the password dialog.
  ''' </summary>
  Public PasswordValidationOk As Boolean = False
  Private CurrentUser As ASInterfaces.UserInterfaces.IUser
  ''' <summary>
  ''' Name of the account that passed credential validation, or empty when it did not. Offline it is
  ''' copied from the current account without validation, and LoadForm refuses forms that need it
  ''' while it is empty.
  ''' </summary>
  Private PPSName As String
  ''' <summary>
  ''' The single MDI child currently shown; LoadForm and ChangeCredentials close it before anything
  ''' replaces it.
  ''' </summary>
  Private ClientForm As Form
  ''' <summary>
  ''' Written only through SetOnlineStatus (plus one direct set), from load, the timer and
  ''' InitiatePPSEnvironment; LoadForm reads it to gate online-only forms.
  ''' </summary>
  Shared IsOnline As Boolean = False
  ''' <summary>
  ''' Read from TraySettings in Form1_Load; when True, each step writes a trace line to the tray
  ''' log.
  ''' </summary>
  Shared LogStartAndTimerActions As Boolean = False
  ''' <summary>
  ''' Persisted window state, size and location, restored in InitPPSControlpanelSettings and saved
  ''' in Form1_FormClosing.
  ''' </summary>
  Private WithEvents UserSettings As New PPSUserSettings
  Private PasswordBox As frmPassword

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()
    ' Registers the web service factories as soon as the controls exist, before any handler asks
    ' the facade for those services.
    InitializeWebServiceFactories()
    'Add any initialization after the InitializeComponent() call
  End Sub

  ' WebServiceFactory Consolidate Crew Briefing interface
  Private Sub InitializeWebServiceFactories()
    WebServiceFactoryFacade.RegisterCrewBriefingUserService()
    WebServiceFactoryFacade.RegisterControlPanelService(Nothing)
    WebServiceFactoryFacade.RegisterAMEXSYService()
  End Sub

  Private Sub ButtonBar1_ItemClick(ByVal sender As System.Object, ByVal e As Janus.Windows.ButtonBar.ItemEventArgs) Handles ButtonBar1.ItemClick
    Try
      ' The three LoadForm flags are MustBeOnline, MustHavePPSName and MustBeAdmin. For example,
      ' Credentials only needs to be online, while AMEXSY settings needs all three. Any exception
      ' from creating or loading a form ends up in the message box below.
      Select Case e.Item.Key
        Case "ItemDownloadSchedule"
          If LogStartAndTimerActions Then AddToStartAndTimerLog("ButtonBar.ItemClick - ItemDownloadSchedule")
          LoadForm(New LiveUpdateSchedule(), False, False, False)
        Case "ItemLiveSettings"
          If LogStartAndTimerActions Then AddToStartAndTimerLog("ButtonBar.ItemClick - ItemLiveSettings")
          LoadForm(New LiveUpdateSettings(), False, False, False)
        Case "ItemGroupSettings"
          If LogStartAndTimerActions Then AddToStartAndTimerLog("ButtonBar.ItemClick - ItemGroupSettings")
          LoadForm(New GroupSettings(), False, False, False)

        Case "ItemCredentials"
          If LogStartAndTimerActions Then AddToStartAndTimerLog("ButtonBar.ItemClick - ItemCredentials")
          LoadForm(New Credentials, True, False, False)
        Case "ItemPPSProgram"
          If LogStartAndTimerActions Then AddToStartAndTimerLog("ButtonBar.ItemClick - ItemPPSProgram")

          Dim PPSProgramSettings As New PPSProgramSettings
          PPSProgramSettings.CurrentUser = CurrentUser
          LoadForm(PPSProgramSettings, False, False, False)
        Case "ItemProxy"
          If LogStartAndTimerActions Then AddToStartAndTimerLog("ButtonBar.ItemClick - ItemProxy")
          LoadForm(New ProxyServer(), False, False, False)
        Case "ItemAdvancedSettings"
          If LogStartAndTimerActions Then AddToStartAndTimerLog("ButtonBar.ItemClick - ItemAdvancedSettings")
          LoadForm(New AdvancedSettings, False, True, False)
        Case "ItemAMEXSYSettings"
          If LogStartAndTimerActions Then AddToStartAndTimerLog("ButtonBar.ItemClick - ItemAMEXSYSettings")

          Dim AMEXSYProgramSettings As New AMEXSYSettings
          AMEXSYProgramSettings.CurrentUser = CurrentUser
          LoadForm(AMEXSYProgramSettings, True, True, True)
        Case "ItemPPSMisc"
          If LogStartAndTimerActions Then AddToStartAndTimerLog("ButtonBar.ItemClick - ItemPPSMisc")
          ' This item starts a program instead of a child form, so none of LoadForm's gates apply.
          Programs.StartPPSMisc(CurrentUser)
        Case "ItemSetupPriceCalc"
          ' This key only logs and opens nothing.
          If LogStartAndTimerActions Then AddToStartAndTimerLog("ButtonBar.ItemClick - ItemSetupPriceCalc")
        Case Else
          MsgBox("Feature not implementet")

      End Select

    Catch ex As Exception
      MessageBox.Show(ex.Message, "Error launching menu item")
    End Try
  End Sub
  Private Sub LoadFormFromCommandLineArg()
    ' Only the first argument counts, compared in upper case, so "proxy" opens ProxyServer. Here
    ' AdvancedSettings is opened with MustBeOnline set, and PPSMISC or SETUPPRICECALC match but do
    ' nothing.
    If My.Application.CommandLineArgs.Count > 0 Then
      Select Case My.Application.CommandLineArgs(0).ToUpper
        Case "PROXY"
          LoadForm(New ProxyServer(), False, False, False)
        Case "CREDENTIALS"
          LoadForm(New Credentials, True, False, False)
        Case "PPSPROGRAMSETTINGS"
          Dim PPSProgramSettings As New PPSProgramSettings
          PPSProgramSettings.CurrentUser = CurrentUser
          LoadForm(PPSProgramSettings, False, False, False)
        Case "ADVANCEDSETTINGS"
          LoadForm(New AdvancedSettings, True, True, False)
        Case "GROUPSETTINGS"
          LoadForm(New GroupSettings(), False, False, False)
        Case "LIVEUPDATESCHEDULE"
          LoadForm(New LiveUpdateSchedule(), False, False, False)
        Case "AMEXSYSETTINGS"
          Dim AMEXSYSettings As New AMEXSYSettings
          AMEXSYSettings.CurrentUser = CurrentUser
          LoadForm(AMEXSYSettings, True, True, True)
        Case "PPSMISC"
        Case "SETUPPRICECALC"
      End Select
    End If
  End Sub

  ''' <summary>
  ''' Refreshes CBUserObject, then applies the gates in the order online, admin, account name. The
  ''' first gate that fails shows a message and returns, leaving the current child open. Only when
  ''' every gate passes is the old child closed and the new one shown maximized inside this window.
  ''' </summary>
  Public Sub LoadForm(ByVal FormToLoad As Form, Optional ByVal MustBeOnline As Boolean = True, Optional ByVal MustHavePPSName As Boolean = True, Optional ByVal MustBeAdmin As Boolean = False)
    ' This log line is written on every form load, not only at program start.
    WriteStartUpLOG("Controlpannel started:" & DateTime.Now.ToString)
    If LogStartAndTimerActions Then AddToStartAndTimerLog("Getting CBUserObject")
    Try
      ' Gets CrewBriefing user object and caches it in memory
      CBUserObject = WebServiceFactoryFacade.GetCrewBriefingUserService.GetCBUser(CurrentUser.UserName.UserName, CurrentUser.Password)
    Catch
    End Try
    ' Processes pending window messages so the UI can repaint between the slower steps.
    Application.DoEvents()
    If LogStartAndTimerActions Then AddToStartAndTimerLog("Checking MustBeOnline And IsOnline")
    If MustBeOnline AndAlso Not IsOnline Then
      If LogStartAndTimerActions Then AddToStartAndTimerLog("MustBeOnline = True IsOnline = False")
      MessageBox.Show("You must be online to use this function", My.Application.Info.ProductName)
      Exit Sub
    End If

    If LogStartAndTimerActions Then AddToStartAndTimerLog("Checking MustBeAdmin")
    If MustBeAdmin Then
      If LogStartAndTimerActions Then AddToStartAndTimerLog("MustBeAdmin = True, checking CBUserObject rights")
      ' Nothing here means both the refresh above and every earlier lookup failed, so admin rights
      ' cannot be checked.
      If CBUserObject Is Nothing Then
        If LogStartAndTimerActions Then AddToStartAndTimerLog("CBUserObject Is Nothing")
        MessageBox.Show("You must be Admin to use this function and the Credentials could not be validated due to network problems", My.Application.Info.ProductName)
        Return
      End If
      ' Either admin right is enough to pass.
      If Not CBUserObject.CompanySettingsAdminRights AndAlso Not CBUserObject.UserAdminRights Then
        If LogStartAndTimerActions Then AddToStartAndTimerLog("MustBeAdmin = True, CBUserObject.CompanySettingsAdminRights = False AndAlso CBUserObject.UserAdminRights = False")
        MessageBox.Show("You must be Admin to use this function", My.Application.Info.ProductName)
        Exit Sub
      End If
    End If
    Application.DoEvents()
    If LogStartAndTimerActions Then AddToStartAndTimerLog("Cheking MustHavePPSName")
    If MustHavePPSName Then
      If LogStartAndTimerActions Then AddToStartAndTimerLog("MustHavePPSName = True")
      ' In VB, Nothing = "" is True, so a never-set PPSName also fails this check.
      If PPSName = "" Then
        If LogStartAndTimerActions Then AddToStartAndTimerLog("MustHavePPSName = True and PPSName = """"")
        MessageBox.Show("Username and Password has not been entered or is not valid", My.Application.Info.ProductName)
        Exit Sub
      End If
    End If
    Application.DoEvents()
    If ClientForm IsNot Nothing Then
      ' Errors while closing the old child are ignored so the new form still opens.
      Try
        If LogStartAndTimerActions Then AddToStartAndTimerLog("Closing ClientForm")
        ClientForm.Close()
      Catch
      End Try
    End If
    If LogStartAndTimerActions Then AddToStartAndTimerLog("Setting ClientForm")
    ClientForm = FormToLoad
    ClientForm.MdiParent = Me
    ClientForm.WindowState = FormWindowState.Maximized
    Try
      If LogStartAndTimerActions Then AddToStartAndTimerLog("Opening ClientForm")
      ClientForm.Show()
    Catch
    End Try
  End Sub

  Private Sub HideButtonBarItems()
    Try
      ' Only settings legacy type 100 keeps these three items; any other type hides them. If
      ' reading the type fails, every item stays visible.
      If MSettingsManager.Instance.GetSettingsLegacyType() <> 100 Then
        For Each btnItem As Janus.Windows.ButtonBar.ButtonBarItem In ButtonBar1.Groups(0).Items
          If btnItem.Key = "ItemLiveSettings" Then btnItem.Visible = False
          If btnItem.Key = "ItemSetupPriceCalc" Then btnItem.Visible = False
          If btnItem.Key = "ItemGroupSettings" Then btnItem.Visible = False

        Next
      End If
    Catch
    End Try
  End Sub

  Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
    ' Reflects only whether a network connection is available, not whether the web services can be
    ' reached.
    If My.Computer.Network.IsAvailable Then
      SetOnlineStatus(True)
    Else
      SetOnlineStatus(False)
    End If


  End Sub

  Private Sub StartDOSProgram(ByVal Path As String, ByVal ExeName As String, ByVal WorkingDir As String, ByVal Arguments As String)
    Try
      ' Passes DOSProgram as True, so the processor-affinity rule in StartProgram can apply.
      StartProgram(Path, ExeName, WorkingDir, Arguments, True)
    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical, "Unable to start " & ExeName)
    End Try

  End Sub
  Private Sub StartProgram(ByVal Path As String, ByVal ExeName As String, ByVal WorkingDir As String, ByVal Arguments As String, ByVal DOSProgram As Boolean)
    Dim exe_file_exists As Boolean = False
    Try
      ' Looks first in the given Path, then in Program Files\PPS32. For example, Path "C:\X" with
      ' "a.exe" tries C:\X\a.exe and then <ProgramFiles>\PPS32\a.exe, switching Path to the second
      ' folder if the file is found there.
      If File.Exists(Path & "\" & ExeName) Then
        exe_file_exists = True
      ElseIf File.Exists(My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\PPS32\" & ExeName) Then
        Path = My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\PPS32"
        exe_file_exists = True
      Else
        exe_file_exists = False
      End If

      If exe_file_exists Then
        Dim startInfoNoLang As New ProcessStartInfo(Path & "\" & ExeName)
        startInfoNoLang.WorkingDirectory = WorkingDir
        If Arguments <> "" Then startInfoNoLang.Arguments = Arguments
        Dim prs As New Process
        prs = System.Diagnostics.Process.Start(startInfoNoLang)
        If PPSSettings.PPSVersion32Bit = "NO" Then
          If DOSProgram Then
            ' An affinity mask of 1 pins the process to the first processor; this happens only for
            ' DOS programs when the version setting is "NO".
            Dim ip As New IntPtr(1)
            prs.ProcessorAffinity = ip
          End If
        End If

      Else
        MsgBox("The " & ExeName & " executable was not found.", MsgBoxStyle.Critical, "Error")
        Exit Sub
      End If
    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical, "Unable to start " & ExeName)
    End Try
  End Sub

  Private Sub Form1_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
    Try
      ' Activated fires on every activation, so this flag is checked each time; the dialog opens
      ' only while a local settings password exists.
      If Not PasswordValidationOk AndAlso PPS2CBSettings.LocalSettingsPassword <> "" Then
        PasswordBox = New frmPassword
        ' The handler is attached to each newly created dialog, so Cancel always reaches
        ' PasswordBox_CancelClick.
        AddHandler PasswordBox.Cancel_Button.Click, Sub() PasswordBox_CancelClick()
        PasswordBox.ShowDialog()
      End If
    Catch ex As Exception
      MsgBox(ex.ToString)
    End Try
  End Sub

  Private Sub PasswordBox_CancelClick()
    Try
      ' Exit asks the forms to close, and End then stops the process at once so nothing keeps
      ' running after the password is refused.
      Application.Exit()
      End
    Catch ex As Exception
      MsgBox(ex.ToString)
    End Try
  End Sub

  Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
    Try
      WriteStartUpLOG("Controlpannel closed:" & DateTime.Now.ToString)
      ' A minimized state is never saved, so the panel does not reopen minimized.
      If Not Me.WindowState = FormWindowState.Minimized Then
        UserSettings.PPSControlPanelWindowState = Me.WindowState
      End If
      ' Size is saved only in the Normal state, so maximized dimensions never overwrite the
      ' restored size.
      If Me.WindowState = FormWindowState.Normal Then
        UserSettings.PPSControlPanelSize = Me.Size
      End If
      UserSettings.Save()
    Catch
    End Try
  End Sub


  Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Try
      ' The configuration must start before any settings are read below.
      ASConfiguration.EApplication.StartApplication(SelnoTix.Domain.ManagerFactory.MManagerFactory.Instance)
      SelnoTix.Legacy.EApplicationAccessor.SetApplicationInstance(ASConfiguration.EApplication.Instance)

      HideButtonBarItems()

      Try
        ' Read before the first log call, so the start of loading is traced only when the flag is
        ' on.
        LogStartAndTimerActions = TraySettings.LogStartAndTimerActions
      Catch
      End Try
      If LogStartAndTimerActions Then AddToStartAndTimerLog("Starting PPS Controlpanel Settings")

      Try
        ' Assumes online at first; InitiatePPSEnvironment and the timer correct this.
        SetOnlineStatus(True)
      Catch
      End Try

      ' CurrentUser must be set before InitiatePPSEnvironment and the command-line form use it.
      CurrentUser = PPS2CBSettings.GetCurrentUser()

      ControlPanelShared.MainForm = Me

      InitPPSControlpanelSettings()
      InitiatePPSEnvironment()

      LoadFormFromCommandLineArg()
    Catch ex As Exception
      MsgBox(ex.Message, CType(MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, MsgBoxStyle))

    End Try
  End Sub

  'Form1_Load
  Sub InitPPSControlpanelSettings()
    ' Restores the saved window layout; any failure is shown and the form keeps its designer
    ' defaults.
    Try
      If LogStartAndTimerActions Then AddToStartAndTimerLog("InitPPSControlpanelSettings")
      '--- Initialize local setting values
      Me.WindowState = UserSettings.PPSControlPanelWindowState
      Me.Size = UserSettings.PPSControlPanelSize
      ' Bind form location to start info panel location
      Dim LocationBindning As New Binding("Location", UserSettings, "PPSControlpanelLocation", True, DataSourceUpdateMode.OnPropertyChanged)
      Me.DataBindings.Add(LocationBindning)

    Catch ex As Exception
      MsgBox(ex.ToString)
    End Try
  End Sub


  Public Sub InitiatePPSEnvironment()
    '--PPSName
    If My.Computer.Network.IsAvailable Then
      Try
        SetOnlineStatus(True)
        IsOnline = True
        Try
          'Use accounts 
          Dim accounts As ICollection(Of IAccount) = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetInstalledAccounts()
          Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(Form1))
          Dim DefaultIcon As System.Drawing.Icon = CType(resources.GetObject("dcmdDefault.Icon"), System.Drawing.Icon)

          Dim usernameCurrentAccount As New Dictionary(Of String, IAccount)
          For Each currentAccount As IAccount In accounts
            Dim usernameForCurrentAccount As String = PPS2CBSettings.Username(currentAccount)
            ' Skips empty usernames and keeps only the first account for each username. For
            ' example, two accounts both named "ops" give one entry, tied to the first one found.
            If Not (String.IsNullOrEmpty(usernameForCurrentAccount) OrElse usernameCurrentAccount.ContainsKey(usernameForCurrentAccount)) Then
              usernameCurrentAccount.Add(usernameForCurrentAccount, currentAccount)
            End If
          Next

          ' Clearing first means each rerun after an account change rebuilds the list instead of
          ' adding to it.
          dcmdPPSName.Commands.Clear()
          ' Entries are sorted by username. Tag carries the account, which Command_Click reads to
          ' switch users.
          For Each usernameAndAccount As String In usernameCurrentAccount.Keys.OrderBy(Function(x) x)
            Dim currentAccount As IAccount = usernameCurrentAccount.Item(usernameAndAccount)
            Dim cmd As New Janus.Windows.Ribbon.DropDownCommand
            cmd.Visible = True
            cmd.Name = usernameAndAccount
            cmd.ActAsOptionButton = True
            cmd.Icon = DefaultIcon
            cmd.Key = usernameAndAccount
            cmd.SuperTipSettings.ImageListProvider = cmd
            cmd.Text = usernameAndAccount
            cmd.Tag = currentAccount
            AddHandler cmd.Click, AddressOf Command_Click

            dcmdPPSName.Commands.Add(cmd)
          Next usernameAndAccount

          'Validate credentials in CrewBriefing database
          If WebServiceFactoryFacade.GetControlPanelService().ValidateUserCredentials(CurrentUser) Then
            PPSName = CurrentUser.CurrentAccount.Name
            dcmdPPSName.Text = "PPS: " & PPSName
            Try
              'Gets CBUserObject from server
              CBUserObject = WebServiceFactoryFacade.GetCrewBriefingUserService.GetCBUser(CurrentUser.UserName.UserName, CurrentUser.Password)
            Catch ex As Exception
              ' The ForceSilent setting suppresses this message.
              If Not PPS2CBSettings.ForceSilent Then System.Windows.Forms.MessageBox.Show(ex.Message, "Error getting CBUser object from server.")
            End Try
          Else
            PPSName = ""
            dcmdPPSName.Text = SelnoTix.Legacy.ControlPanelShared.NoPPSNameText
          End If
        Catch ex As Exception
          MsgBox("Error validating username/password:" & ex.Message)
        End Try
      Catch ex As Exception
        SetOnlineStatus(False)
      End Try
    Else
      SetOnlineStatus(False)
      PPSName = CurrentUser.CurrentAccount.Name
      If PPSName = "" Then
        dcmdPPSName.Text = SelnoTix.Legacy.ControlPanelShared.NoPPSNameText
      Else
        dcmdPPSName.Text = "PPS: " & PPSName
      End If
    End If

    Try
      ' The status texts are set independently; if one fails, its panel keeps its previous text.
      spnlCB.Text = SelnoTix.Legacy.ControlPanelShared.GetCBCredentialsStatusText(CurrentUser)
    Catch
    End Try
    Try
      spnlPPSPath.Text = PPS2CBSettings.CompanyDataDir(CurrentUser.CurrentAccount)
    Catch
    End Try
  End Sub

  Private Sub Command_Click(ByVal sender As Object, ByVal e As Janus.Windows.Ribbon.CommandEventArgs)
    Try
      ' Tag holds the IAccount stored when the drop-down was built in InitiatePPSEnvironment.
      Dim account As IAccount = CType(CType(sender, Janus.Windows.Ribbon.DropDownCommand).Tag, IAccount)
      ChangeCredentials(account)
    Catch ex As Exception
      WriteLOG("Failed to change Credentials." & ex.Message)
    End Try


  End Sub

  ''' <summary>
  ''' IsOnline changes only after the panel text and icon are updated. If one of those updates
  ''' throws, the flag stays as it was and the error is rethrown with its full text.
  ''' </summary>
  Private Sub SetOnlineStatus(ByVal OnlineStatus As Boolean)
    Try
      If OnlineStatus Then
        spnlOnline.Text = SelnoTix.Legacy.ControlPanelShared.NetworkstatusOnlineText
        spnlOnline.Icon = My.Resources.connect
        IsOnline = True
      Else
        spnlOnline.Text = SelnoTix.Legacy.ControlPanelShared.NetworkstatusNotOnlineText
        spnlOnline.Icon = My.Resources.NoConnect
        IsOnline = False
      End If

    Catch ex As Exception
      Throw New Exception(ex.ToString)
    End Try
  End Sub


  Shared Function IsCurrentUserAdmin() As Boolean
    Dim Result As Boolean = False
    Try
      ' Returns False when no user record is cached. Or evaluates both rights, and either one
      ' being set is enough.
      If CBUserObject IsNot Nothing AndAlso (CBUserObject.CompanySettingsAdminRights Or CBUserObject.UserAdminRights) Then Result = True
    Catch ex As Exception
      Throw New Exception
    End Try
    Return Result
  End Function

  Private Sub ChangeCredentials(ByVal account As ASInterfaces.UserInterfaces.IAccount)
    ' Steps run in this order: close the child, clear the cache so the previous user's admin
    ' rights cannot be reused, load the new user, then rebuild names and status.
    If ClientForm IsNot Nothing Then
      ClientForm.Close()
    End If

    CBUserObject = Nothing
    CurrentUser = MSettingsManager.Instance.GetUser(account, False)

    InitiatePPSEnvironment()

  End Sub


  Private Sub AddToStartAndTimerLog(ByVal ActionString As String)
    Try
      ' Logging failures are swallowed so tracing never interrupts the panel.
      WriteLOG("ControlPanelSettings - StartAndTimerLogging - " & ActionString)
    Catch
    End Try
  End Sub

  Sub WriteLOG(ByVal LogText As String)
    Try
      ' Each call opens, appends one timestamped line and closes the file in PPSTempDir, so
      ' entries from separate calls never share an open handle.
      Dim SW As StreamWriter = File.AppendText(Path.Combine(PPS2CBSettings.PPSTempDir, "PPSTrayLog.txt"))
      SW.Write(Now.ToString & "->" & LogText & vbNewLine)
      SW.Close()
    Catch
    End Try
  End Sub

  Sub WriteStartUpLOG(ByVal LogText As String)
    Try
      ' Same pattern as WriteLOG, but the lines go to a separate startup log file.
      Dim SW As StreamWriter = File.AppendText(Path.Combine(PPS2CBSettings.PPSTempDir, "PPSTrayStartUpLog.txt"))
      SW.Write(Now.ToString & "->" & LogText & vbNewLine)
      SW.Close()
    Catch
    End Try
  End Sub

End Class
