' Hosts one user control in a main window and decides which configured user it runs as, taking
' that user from an .ini file named on the command line, from KEY=value command-line arguments, or
' from the stored current user. Load sets up logging and display tracking, then InitForm resolves
' CurrentUser and ValidUsers, LoadForm restores window settings and probes the server, and
' LoadAmexyControl places a ValmeTo control over the form when CodeVerify allows it. CurrentUser,
' PPSName, IsOnline, CBUserObject and CodeVerify are shared fields written by the environment
' setup and read by LoadControl and the account drop-down handlers. A timer refreshes the online
' indicator, and the ten drop-down commands switch account and reload the control.
Imports SelnoTix.Utility.ASErrorHandling
Imports SelnoTix.Legacy
Imports SelnoTix.Legacy.PPS2CBSettings
Imports SelnoTix.Legacy.MSettingsManager
Imports SelnoTix.Domain.ManagerFactory
Imports SelnoTix.Domain.ASInterfaces.TrayInterfaces.PPSManagerInterfaces
Imports SelnoTix.Domain.ASInterfaces.ManagerInterfaces
Imports SelnoTix.Domain.ASSettings.PPS
Imports ASInterfaces.UserInterfaces
Imports SelnoTix.Foundation.ASWebServices
Imports Microsoft.Win32


Public Class Form1

    ' Log
    Private Shared s_Log As ASLog = ASLogManager.Instance.GetLogger(GetType(Form1))

    ''' <summary>
    ''' Starts as True and is afterwards written by SetOnlineStatus; LoadControl refuses controls
    ''' that need a connection while it is False.
    ''' </summary>
    Private IsOnline As Boolean = True
    Private CBUserObject As SelnoTix.Foundation.ASWebServices.CrewBriefingUserServiceReference.CBUser
    Private PPSName As String
    Private ClientControl As UserControl
    Private UserSettings As PPSUserSettings = New PPSUserSettings
    ''' <summary>
    ''' Sentinel value: CheckPPSPath returns at once while the field still holds this text.
    ''' </summary>
    Private LocalPPSDir As String = "NotSet"
    Private CodeVerify As PPSCodeVerify.Verify
    ''' <summary>
    ''' Maps the 1-based account index (1 to 10) to its drop-down command, using the same index that
    ''' GetAccountByIndex receives.
    ''' </summary>
    Private DropDownCommandsList As Dictionary(Of Integer, Janus.Windows.Ribbon.DropDownCommand) = New Dictionary(Of Integer, Janus.Windows.Ribbon.DropDownCommand)
    Private CurrentUser As IUser
    ''' <summary>
    ''' Stays Nothing until InitForm runs, and is replaced by a new list each time a non-empty user
    ''' list is parsed.
    ''' </summary>
    Private ValidUsers As List(Of IUser)

    ''' <summary>
    ''' Set at the start of InitForm, so the Load handler runs the web service setup and InitForm
    ''' only while it is still False.
    ''' </summary>
    Private IsFormLoaded As Boolean

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The application instance is started and handed to the accessor before any user or
        ' settings lookup below relies on it.
        ASConfiguration.EApplication.StartApplication(MManagerFactory.Instance)
        SelnoTix.Legacy.EApplicationAccessor.SetApplicationInstance(ASConfiguration.EApplication.Instance)

        Dim lUsername As String = Nothing
        Dim lUserList As String = Nothing

        ' Logs all levels to a file under the home path, using a day-month-year timestamp pattern.
        ASLogManager.Instance.UseFileLog(IO.Path.Combine(PPSFileSystem.GetHomepath(), "AMEXSY.log"), "All", "%date{dd-MM-yy HH:mm:ss} %-5level %logger [%thread] - %message%newline")

        ' The ini file is read only when an existing .ini argument is present; otherwise both
        ' strings stay Nothing and InitForm falls back to the KEY=value arguments.
        If DoesCommandlineIncludeIniFile() Then
            s_Log.Debug("AMEXSY is started with Commandline")
            Dim lUser As IUser = GetUserFromIniFile()
            If lUser IsNot Nothing Then
                lUsername = lUser.UserName.UserName
                s_Log.DebugFormat("User is found in inifile: {0}", lUsername)
            End If
            lUserList = GetUserListFromIniFile()
        End If

        ' Records the current screen's device name so the display-change handler can tell whether
        ' the form ended up on another screen.
        My.Settings.CurrentDisplay = Screen.FromControl(Me).DeviceName

        SubscribeSystemEvents()

        If Not IsFormLoaded Then
            ' Registration must come before InitForm, because LoadForm reaches
            ' InitiatePPSEnvironment, which calls GetControlPanelService.
            InitializeWebServiceFactories()

            InitForm(lUsername, lUserList)

        End If
    End Sub

    Private Function DoesCommandlineIncludeIniFile() As Boolean
        ' True when some argument ends in .ini and names an existing file.
        Return Not String.IsNullOrEmpty(GetIniFileFromCommandLine)
    End Function

    ''' <summary>
    ''' A user string is tried first as an installed username and then as an account PPS name; with
    ''' no string, the command line is tried and then the stored current user.
    ''' </summary>
    Public Sub InitForm(ByVal User As String, ByVal UserList As String)
        IsFormLoaded = True

        ' Reset first so that an empty list later means only the current user is allowed.
        ValidUsers = New List(Of IUser)

        If String.IsNullOrEmpty(User) Then
            ' Besides returning a user, this call can also fill ValidUsers from a USERLIST=
            ' argument.
            CurrentUser = GetUserFromCommandLine()

            If CurrentUser Is Nothing Then
                CurrentUser = PPS2CBSettings.GetCurrentUser()
            End If
        Else
            CurrentUser = InitUserFromUserString(User)

            If CurrentUser Is Nothing Then
                CurrentUser = InitUserFromAccountString(User)
            End If
        End If

        ' A list taken from the ini file replaces any list built earlier in this method.
        If Not String.IsNullOrEmpty(UserList) Then
            InitUsersFromUserList(UserList)
        End If

        InitiateDropdownCommandsList()

        ' LoadForm runs first because it assigns CodeVerify, which LoadAmexyControl reads.
        LoadForm()
        LoadAmexyControl()
    End Sub

    Private Sub SubscribeSystemEvents()
        AddHandler SystemEvents.DisplaySettingsChanged, AddressOf SystemEvents_DisplaySettingsChanged
    End Sub

    ''' <summary>
    ''' When the form's screen no longer matches the recorded one, the form moves to the top-left
    ''' corner of the first screen and the new device name is recorded.
    ''' </summary>
    Private Sub SystemEvents_DisplaySettingsChanged(sender As Object, e As EventArgs)
        If Screen.FromControl(Me).DeviceName <> My.Settings.CurrentDisplay Then

            Dim lNewDisplay As Screen = Screen.AllScreens.First()

            If lNewDisplay IsNot Nothing Then
                Dim lLocation As Point = lNewDisplay.Bounds.Location
                Location = lLocation

                My.Settings.CurrentDisplay = Screen.FromControl(Me).DeviceName
            End If
        End If
    End Sub

    ''' <summary>
    ''' Errors are shown in a message box and not passed on, so InitForm still goes on to load the
    ''' control.
    ''' </summary>
    Public Sub LoadForm()
        Try

            InitPPSControlpanelSettings()

            InitiatePPSEnvironment()
            ' Adds a version suffix to the window title, choosing the text by whether TrayVersion
            ' is empty.
            If TraySettings.TrayVersion = "" Then
                Text = Text & " Version: [Unknown]"
            Else
                Text = Text & " Version: 3.5.4"
            End If

            ' CBUserObject is set only after online validation succeeds. This assignment runs
            ' after InitiatePPSEnvironment, so it replaces the CodeVerify built by
            ' UpdatePPSVerify.
            If CBUserObject Is Nothing Then
                CodeVerify = New PPSCodeVerify.Verify("")
            Else
                CodeVerify = New PPSCodeVerify.Verify(CBUserObject.PPSName)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Tries USER= as an installed username, then ACCOUNT= or, if that is empty, PPSNAME= as an
    ''' account name. Example: with only ACCOUNT=X, the account named X is looked up. Returns
    ''' Nothing, without reading USERLIST, when none of these keys is present.
    ''' </summary>
    Private Function GetUserFromCommandLine() As IUser
        Dim lCurrentUser As IUser = Nothing

        'First try to find an Username matching a user in Servicehandler/MultiUser/Usersettings
        Dim User As String = GetValueFromCommandLine("USER")
        lCurrentUser = InitUserFromUserString(User)

        'if we didn't find a user try to retrieve the current user using ppsname
        If lCurrentUser Is Nothing Then
            User = GetValueFromCommandLine("ACCOUNT")

            If String.IsNullOrEmpty(User) Then
                User = GetValueFromCommandLine("PPSNAME")
            End If

            If String.IsNullOrEmpty(User) Then
                Return lCurrentUser
            End If

            lCurrentUser = InitUserFromAccountString(User)
        End If

        'Get a possible list of valid users
        User = GetValueFromCommandLine("USERLIST")
        ' An empty or missing USERLIST value leaves ValidUsers unchanged.
        InitUsersFromUserList(User)

        Return lCurrentUser
    End Function

    Private Function GetUserFromIniFile() As IUser
        Dim lFileName As String = GetIniFileFromCommandLine()
        Return GetUserFromIniFile(lFileName)
    End Function

    ''' <summary>
    ''' The whole file is uppercased, so keys match regardless of case and the returned username is
    ''' uppercase. The first line containing the key wins.
    ''' </summary>
    Private Function GetUserFromIniFile(ByVal IniFileName As String) As IUser
        If Not IO.File.Exists(IniFileName) Then
            Return Nothing
        End If

        Dim lReadAllText As String = IO.File.ReadAllText(IniFileName).ToUpperInvariant()
        If String.IsNullOrEmpty(lReadAllText) Then
            Return Nothing
        Else
            ' A "USERLIST;" line does not contain "USER;", because an L follows USER there, so the
            ' two keys never match the same line by accident.
            Dim lKey As String = "USER;"
            If lReadAllText.IndexOf(lKey, StringComparison.Ordinal) < 0 Then
                Return Nothing
            End If

            Dim lSr As New IO.StringReader(lReadAllText)
            Dim lLine As String = lSr.ReadLine()

            While lLine IsNot Nothing
                If lLine.IndexOf(lKey, StringComparison.Ordinal) >= 0 Then
                    Return GetUserFromIniFileLine(lLine, lKey)
                End If

                lLine = lSr.ReadLine()
            End While
        End If

        Return Nothing
    End Function

    Private Function GetUserListFromIniFile() As String
        Dim lFileName As String = GetIniFileFromCommandLine()
        Return GetUserListFromIniFile(lFileName)
    End Function

    ''' <summary>
    ''' Same scan as the user lookup, but it returns the raw text after "USERLIST;" instead of
    ''' resolving a user.
    ''' </summary>
    Private Function GetUserListFromIniFile(ByVal IniFileName As String) As String
        If Not IO.File.Exists(IniFileName) Then
            Return Nothing
        End If

        Dim lReadAllText As String = IO.File.ReadAllText(IniFileName).ToUpperInvariant()
        If String.IsNullOrEmpty(lReadAllText) Then
            Return Nothing
        Else
            Dim lKey As String = "USERLIST;"
            If lReadAllText.IndexOf(lKey, StringComparison.Ordinal) < 0 Then
                Return Nothing
            End If

            Dim lSr As New IO.StringReader(lReadAllText)
            Dim lLine As String = lSr.ReadLine()

            While lLine IsNot Nothing
                If lLine.IndexOf(lKey, StringComparison.Ordinal) >= 0 Then
                    Return GetValueFromIniFileLine(lLine, lKey)
                End If

                lLine = lSr.ReadLine()
            End While
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Cuts key.Length characters from the start of the line, so the key is expected to begin the
    ''' line. Example: "USERLIST;A;B" gives "A;B".
    ''' </summary>
    Private Function GetValueFromIniFileLine(ByVal iniFileLine As String, ByVal key As String) As String
        If String.IsNullOrEmpty(iniFileLine) OrElse String.IsNullOrEmpty(key) Then
            Return Nothing
        End If

        If iniFileLine.IndexOf(key, StringComparison.Ordinal) < 0 Then
            Return Nothing
        End If

        Return iniFileLine.Substring(key.Length)
    End Function

    ''' <summary>
    ''' Resolves the text after the key as an installed username.
    ''' </summary>
    Private Function GetUserFromIniFileLine(ByVal iniFileLine As String, ByVal userKey As String) As IUser
        If iniFileLine.IndexOf(userKey, StringComparison.Ordinal) < 0 Then
            Return Nothing
        End If

        Dim lUsernameString As String = GetValueFromIniFileLine(iniFileLine, userKey)

        Return InitUserFromUserString(lUsernameString)
    End Function

    ''' <summary>
    ''' Each argument is lowercased and trimmed before the .ini check, so "X.INI " also matches. An
    ''' exception on one argument skips only that argument. Returns String.Empty when nothing
    ''' matches.
    ''' </summary>
    Private Function GetIniFileFromCommandLine() As String
        For Each lArg As String In System.Environment.GetCommandLineArgs()
            Try
                If lArg.ToLowerInvariant().Trim().EndsWith(".ini") AndAlso IO.File.Exists(lArg) Then
                    Return lArg
                End If

            Catch ex As Exception
            End Try
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns Nothing for an empty string or an unknown account name; otherwise it returns the
    ''' user for the account found by PPS name.
    ''' </summary>
    Private Function InitUserFromAccountString(ByVal accountString As String) As IUser
        Dim lCurrentUser As IUser = Nothing

        If String.IsNullOrEmpty(accountString) Then
            Return lCurrentUser
        End If

        Dim lAccount As IAccount = PPS2CBSettings.GetAccountByPPSName(accountString)

        If lAccount IsNot Nothing Then
            lCurrentUser = SelnoTix.Legacy.MSettingsManager.Instance.GetUser(lAccount, False)
        End If
        Return lCurrentUser
    End Function

    ''' <summary>
    ''' Returns Nothing for empty input without calling the settings manager.
    ''' </summary>
    Private Function InitUserFromUserString(ByVal userString As String) As IUser
        Dim lCurrentUser As IUser = Nothing

        If Not String.IsNullOrEmpty(userString) Then
            lCurrentUser = SelnoTix.Legacy.MSettingsManager.Instance.GetInstalledUserByUsername(userString)
        End If
        Return lCurrentUser
    End Function

    ''' <summary>
    ''' Names that do not resolve are skipped. "A;B;" splits into three entries, and the empty last
    ''' entry is also passed to the lookup.
    ''' </summary>
    Private Sub InitUsersFromUserList(ByVal UserListString As String)
        If Not String.IsNullOrEmpty(UserListString) Then
            Dim lArray As String() = UserListString.Split(";"c)

            ValidUsers = New List(Of IUser)
            For Each sUser As String In lArray

                Dim lValidUser As IUser = SelnoTix.Legacy.MSettingsManager.Instance.GetInstalledUserByUsername(sUser)
                If lValidUser IsNot Nothing Then
                    ValidUsers.Add(lValidUser)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Matches the key prefix without regard to case and stops at the first match. Example: "user=
    ''' jdoe " with key USER gives "jdoe". Returns String.Empty when the key is absent.
    ''' </summary>
    Private Function GetValueFromCommandLine(ByVal Key As String) As String
        Dim Arg As String = String.Empty

        For Each LoopArg As String In My.Application.CommandLineArgs
            Dim KeyFormat As String = Key.ToUpper & "="
            If LoopArg.ToUpper().StartsWith(KeyFormat) Then
                Arg = LoopArg.Substring(KeyFormat.Length).Trim
                Exit For
            End If
        Next

        Return Arg
    End Function

    Private Sub LoadAmexyControl()
        ' Access depends on the AMEXSY flag of the CodeVerify object built during LoadForm or the
        ' account switch.
        If CodeVerify.AMEXSY Then
            ' With no valid users listed, the current user alone is allowed. Otherwise the viewer
            ' receives this same List instance.
            Dim lValidUsers As List(Of IUser) = ValidUsers
            If lValidUsers.Count = 0 Then
                lValidUsers = New List(Of IUser) From {CurrentUser}
            End If
            Dim lValmeTo As New ValmeTo
            lValmeTo.CurrentUser = CurrentUser
            lValmeTo.ValidUsers = lValidUsers

            ' The control's refresh event writes its text into the refresh status panel through
            ' ValmeToRefreshAction.
            AddHandler lValmeTo.AMEXSYRefreshAction, New ValmeTo.AMEXSYRefreshActionEventHandler(AddressOf ValmeToRefreshAction)

            ' With default arguments, LoadControl also requires online status and a non-empty
            ' PPSName; if either is missing it shows a message and attaches nothing.
            LoadControl(lValmeTo)
        Else
            MessageBox.Show("You do not have access to this subscription", "Access blocked")
            spnlRefresh.Text = ""
        End If

    End Sub

    Public Sub InitPPSControlpanelSettings()
        Try

            ' The form is maximized before its size is set from the saved user settings.
            Me.WindowState = Windows.Forms.FormWindowState.Maximized
            Me.Size = UserSettings.PPSControlPanelSize

            Dim lBinding As Binding
            ' Two-way binding with formatting on: each move of the window updates
            ' PPSControlpanelLocation at once, and FormClosing later saves UserSettings.
            lBinding = New Binding("Location", UserSettings, "PPSControlpanelLocation", True, DataSourceUpdateMode.OnPropertyChanged)
            Me.DataBindings.Add(lBinding)

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub InitiateDropdownCommandsList()
        ' Both InitForm and InitiatePPSEnvironment call this; the count check stops a second call
        ' from adding duplicate keys, which would make Add throw.
        If DropDownCommandsList.Count = 0 Then
            DropDownCommandsList.Add(1, dcmdDefault)
            DropDownCommandsList.Add(2, dcmdSecond)
            DropDownCommandsList.Add(3, dcmdThird)
            DropDownCommandsList.Add(4, dcmdFourth)
            DropDownCommandsList.Add(5, dcmdFifth)
            DropDownCommandsList.Add(6, dcmdSixth)
            DropDownCommandsList.Add(7, dcmdSeventh)
            DropDownCommandsList.Add(8, dcmdEighth)
            DropDownCommandsList.Add(9, dcmdNinth)
            DropDownCommandsList.Add(10, dcmdTenth)

        End If
    End Sub

    Private Sub InitializeWebServiceFactories()
        WebServiceFactoryFacade.RegisterControlPanelService(Nothing)
        WebServiceFactoryFacade.RegisterCrewBriefingUserService()
        WebServiceFactoryFacade.RegisterAMEXSYService()
    End Sub

    ''' <summary>
    ''' When the network is up, TestConnect decides online status, and any exception from it marks
    ''' the form offline. Errors during account listing or validation show a message instead. When
    ''' the network is down, the stored account name is used without validation.
    ''' </summary>
    Public Sub InitiatePPSEnvironment()
        'Check if connected
        If My.Computer.Network.IsAvailable Then
            'Check if PPS server is available

            Try
                Dim Ret As String = WebServiceFactoryFacade.GetControlPanelService.TestConnect()
                SetOnlineStatus(True)
                IsOnline = True
                Try

                    'Loop for PPSNames on Server
                    InitiateDropdownCommandsList()
                    Dim lAccountName As String
                    ' Account indices 1 to 10 match the ten drop-down commands; an account with an
                    ' empty username hides its command.
                    For index As Integer = 1 To 10
                        lAccountName = PPS2CBSettings.Username(SelnoTix.Legacy.MSettingsManager.Instance.GetAccountByIndex(index))
                        If lAccountName = "" Then
                            DropDownCommandsList.Item(index).Visible = False
                        Else
                            DropDownCommandsList.Item(index).Visible = True
                            DropDownCommandsList.Item(index).Text = lAccountName
                        End If
                    Next

                    ' Only a validated user gets a PPSName; an empty PPSName later blocks
                    ' LoadControl.
                    Dim Validated As Boolean = WebServiceFactoryFacade.GetControlPanelService.ValidateUserCredentials(CurrentUser)
                    If Validated Then

                        PPSName = CurrentUser.CurrentAccount.Name


                        spnlPPSName.Text = "PPS Name: " & PPSName
                        dcmdPPSName.Text = "PPS: " & PPSName

                        Try

                            CBUserObject = WebServiceFactoryFacade.GetCrewBriefingUserService.GetCBUser(CurrentUser.UserName.UserName, CurrentUser.Password)


                        Catch ex As Exception

                            ' The error message is skipped when ForceSilent is set.
                            If Not ForceSilent Then
                                MessageBox.Show(ex.Message, "Error getting CBUser object from server.")
                            End If


                        End Try


                    Else
                        PPSName = ""
                        spnlPPSName.Text = ControlPanelShared.NoPPSNameText
                        dcmdPPSName.Text = ControlPanelShared.NoPPSNameText
                    End If
                Catch ex As Exception
                    MsgBox("Error validating username/password:" & ex.Message)
                End Try
            Catch ex As Exception
                SetOnlineStatus(False)
            End Try
        Else
            SetOnlineStatus(False)
            ' The account name is taken from local settings with no server check.
            PPSName = CurrentUser.CurrentAccount.Name
            If PPSName = "" Then
                spnlPPSName.Text = ControlPanelShared.NoPPSNameText
                dcmdPPSName.Text = ControlPanelShared.NoPPSNameText
            Else
                spnlPPSName.Text = "PPS Name: " & PPSName
                dcmdPPSName.Text = "PPS: " & PPSName
            End If
        End If

        Try
            ' Any failure while building the credential status text is ignored, so UpdatePPSVerify
            ' still runs.
            spnlCB.Text = ControlPanelShared.GetCBCredentialsStatusText(CurrentUser)
        Catch ex As Exception
        End Try

        UpdatePPSVerify()
    End Sub

    ''' <summary>
    ''' Checks online status, then admin rights, then PPSName, in that order, and stops at the first
    ''' failure with a message. The admin check reads CBUserObject. A passing control replaces the
    ''' current one, docked to fill the form.
    ''' </summary>
    Public Sub LoadControl(ByVal Control As UserControl, Optional ByVal MustBeOnline As Boolean = True, Optional ByVal MustHavePPSName As Boolean = True, Optional ByVal MustBeAdmin As Boolean = False)
        Try
            Application.DoEvents()
            If MustBeOnline Then
                If Not IsOnline Then
                    MessageBox.Show("You must be online to use this function", My.Application.Info.ProductName)
                    Exit Sub
                End If
            End If

            If MustBeAdmin Then
                If Not CBUserObject.CompanySettingsAdminRights AndAlso Not CBUserObject.UserAdminRights Then
                    MessageBox.Show("You must be Admin to use this function", My.Application.Info.ProductName)
                    Exit Sub
                End If
            End If


            Application.DoEvents()
            If MustHavePPSName Then
                If PPSName = "" Then
                    MessageBox.Show("Username and Password has not been entered or is not valid", My.Application.Info.ProductName)
                    Exit Sub
                End If
            End If

            Application.DoEvents()
            ' The previous control is disposed before the new one is attached; errors in this
            ' branch are swallowed, and other errors are wrapped and rethrown.
            If Not ClientControl Is Nothing Then
                Try
                    ClientControl.Dispose()

                    ClientControl = Control
                    ClientControl.Parent = Me
                    ClientControl.Dock = DockStyle.Fill
                    ClientControl.Show()
                Catch
                End Try
            Else

                ClientControl = Control
                ClientControl.Parent = Me
                ClientControl.Dock = DockStyle.Fill
                ClientControl.Show()
            End If
        Catch ex As Exception
            Throw New Exception("Error loading form", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each tick sets the online indicator from network availability and then checks whether the
    ''' assets path has changed.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        'Detect if PPS is online (connected to internet)
        If My.Computer.Network.IsAvailable Then

            SetOnlineStatus(True)
        Else
            SetOnlineStatus(False)
        End If

        CheckPPSPath()

    End Sub

    ''' <summary>
    ''' Keeps the status panel text, its icon and IsOnline in step.
    ''' </summary>
    Private Sub SetOnlineStatus(ByVal OnlineStatus As Boolean)
        Try
            If OnlineStatus Then
                spnlOnline.Text = ControlPanelShared.NetworkstatusOnlineText
                spnlOnline.Icon = My.Resources.connect
                IsOnline = True
            Else
                spnlOnline.Text = ControlPanelShared.NetworkstatusNotOnlineText
                spnlOnline.Icon = My.Resources.NoConnect
                IsOnline = False
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    Private Sub CheckPPSPath()
        Try
            If LocalPPSDir = "NotSet" Then Exit Sub
            ' When the current account's assets directory differs from the stored one, the stored
            ' path is updated, the control is disposed and the environment is rebuilt; the control
            ' is not reloaded here. Exceptions are ignored.
            If Not LocalPPSDir = SelnoTix.Legacy.PPS2CBSettings.AssetsDir(CurrentUser.CurrentAccount) Then
                'Path has changed
                LocalPPSDir = SelnoTix.Legacy.PPS2CBSettings.AssetsDir(CurrentUser.CurrentAccount)
                If Not ClientControl Is Nothing Then
                    ClientControl.Dispose()
                End If
                InitiatePPSEnvironment()
            End If
        Catch
        End Try
    End Sub

    Private Sub UpdatePPSVerify()
        Try
            ' On failure the previous CodeVerify is kept and a warning is logged.
            CodeVerify = New PPSCodeVerify.Verify(CurrentUser.CurrentAccount.Name, True)
        Catch ex As Exception
            ASLogManager.Instance.GetLogger(Me.GetType).Warning("Error creating new PPSCodeVerify.Verify object", ex)
        End Try

        ' PPSVersion32Bit is set only while it is empty, so the first result stays:
        ' ScheduleFlightPlanning true gives "NO", otherwise "YES".
        If CodeVerify IsNot Nothing AndAlso PPSSettings.PPSVersion32Bit = String.Empty Then
            If CodeVerify.ScheduleFlightPlanning Then
                PPSSettings.PPSVersion32Bit = "NO"
            Else
                PPSSettings.PPSVersion32Bit = "YES"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each drop-down handler passes its fixed index, from 1 to 10, to ChangeCredentials.
    ''' </summary>
    Private Sub dcmdDefault_Click(ByVal sender As Object, ByVal e As Janus.Windows.Ribbon.CommandEventArgs) Handles dcmdDefault.Click
        ChangeCredentials(1)
    End Sub

    Private Sub dcmdSecond_Click(ByVal sender As Object, ByVal e As Janus.Windows.Ribbon.CommandEventArgs) Handles dcmdSecond.Click
        ChangeCredentials(2)
    End Sub

    Private Sub dcmdThird_Click(ByVal sender As Object, ByVal e As Janus.Windows.Ribbon.CommandEventArgs) Handles dcmdThird.Click
        ChangeCredentials(3)
    End Sub

    Private Sub dcmdFourth_Click(ByVal sender As Object, ByVal e As Janus.Windows.Ribbon.CommandEventArgs) Handles dcmdFourth.Click
        ChangeCredentials(4)
    End Sub

    Private Sub dcmdFifth_Click(ByVal sender As Object, ByVal e As Janus.Windows.Ribbon.CommandEventArgs) Handles dcmdFifth.Click
        ChangeCredentials(5)
    End Sub

    Private Sub dcmdSixth_Click(ByVal sender As Object, ByVal e As Janus.Windows.Ribbon.CommandEventArgs) Handles dcmdSixth.Click
        ChangeCredentials(6)
    End Sub

    Private Sub dcmdSeventh_Click(ByVal sender As Object, ByVal e As Janus.Windows.Ribbon.CommandEventArgs) Handles dcmdSeventh.Click
        ChangeCredentials(7)
    End Sub

    Private Sub dcmdEighth_Click(ByVal sender As Object, ByVal e As Janus.Windows.Ribbon.CommandEventArgs) Handles dcmdEighth.Click
        ChangeCredentials(8)
    End Sub

    Private Sub dcmdNinth_Click(ByVal sender As Object, ByVal e As Janus.Windows.Ribbon.CommandEventArgs) Handles dcmdNinth.Click
        ChangeCredentials(9)
    End Sub

    Private Sub dcmdTenth_Click(ByVal sender As Object, ByVal e As Janus.Windows.Ribbon.CommandEventArgs) Handles dcmdTenth.Click
        ChangeCredentials(10)
    End Sub


    Private Sub ChangeCredentials(ByVal AccountIndex As Integer)
        ' Turns the index into the account at that position in the settings manager.
        ChangeCredentials(SelnoTix.Legacy.MSettingsManager.Instance.GetAccountByIndex(AccountIndex))
    End Sub

    ''' <summary>
    ''' The order matters: the new user must be in place before InitiatePPSEnvironment validates it,
    ''' and LoadAmexyControl reads the CodeVerify that the environment step rebuilds.
    ''' </summary>
    Private Sub ChangeCredentials(ByVal Account As IAccount)
        If Not ClientControl Is Nothing Then
            ClientControl.Dispose()
        End If
        CurrentUser = SelnoTix.Legacy.MSettingsManager.Instance.GetUser(Account, False)
        InitiatePPSEnvironment()
        LoadAmexyControl()
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        'Store Controlpanel Windows state
        If Me.WindowState <> FormWindowState.Minimized Then
            UserSettings.PPSControlPanelWindowState = Me.WindowState
        End If


        'Store Controlpanel Size
        If Me.WindowState = FormWindowState.Normal Then
            UserSettings.PPSControlPanelSize = Me.Size
        End If

        UserSettings.Save()

    End Sub

    Private Sub ValmeToRefreshAction(ByVal ValidationText As String)
        ' Shows the text raised by the control's refresh event in the refresh status panel.
        spnlRefresh.Text = ValidationText
    End Sub

End Class
