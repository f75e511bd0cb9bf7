' Implements the settings adapter contract on top of two stores: a per-user registry tree rooted
' at m_RegistryBasePath for app, section and key strings, and the application settings reached
' through EApplicationAccessor for users, accounts and border data. Registry reads go through a
' cached reader that GetSetting creates lazily and rebuilds when reading fails, while SaveSetting
' opens its own settings object on each call. User and account lookups scan the installed accounts
' or users in order, comparing names or ids, and return the first match or Nothing.
Imports SelnoTix.Foundation
Imports SelnoTix.Domain.ASInterfaces
Imports SelnoTix.Utility.ASErrorHandling
Imports SelnoTix.ConfigurationsService
Imports SelnoTix.Foundation.ConfigurationsFoundation
Imports Microsoft.Win32
Imports System.Data.SqlClient

''' <summary>
''' Settings backed by per-user registry values under Software\SELNOTIX\Legacy and by the application
''' settings behind EApplicationAccessor. Many setters and some members throw; see each member.
''' </summary>
Public Class PPS8SettingsAdapter
    Implements ISettingsAdapter

    ''' <summary>
    ''' Root of every registry path used here; SaveSetting appends app and section below it, and
    ''' GetSetting reads the whole tree beneath it.
    ''' </summary>
    Private m_RegistryBasePath As String = "Software\SELNOTIX\Legacy"
    Private Shared s_Log As ASLog = ASLogManager.Instance.GetLogger(GetType(PPS8SettingsAdapter))
    ''' <summary>
    ''' Reader over the whole base path, created by the first GetSetting and replaced when reading
    ''' through it fails; SaveSetting never uses it.
    ''' </summary>
    Private m_CurrentUserRegistrySettings As FCurrentUserRegistrySettings

    ''' <summary>
    ''' Look for the current user's per-application per-section per-key setting
    ''' </summary>
    Public Overridable Function GetSetting(ByVal AppName As String, ByVal Section As String, ByVal Key As String, Optional ByVal [Default] As String = "") Implements ISettingsAdapter.GetSetting
        If m_CurrentUserRegistrySettings Is Nothing Then
            ' A failure to open the reader is swallowed and leaves the field Nothing, so this call
            ' returns Default and the next call tries again.
            Try
                m_CurrentUserRegistrySettings = New FCurrentUserRegistrySettings(m_RegistryBasePath, True)
            Catch
            End Try
        End If

        If m_CurrentUserRegistrySettings Is Nothing Then
            Return [Default]
        Else
            Dim tree As FSettingsTree
            Try
                tree = CType(m_CurrentUserRegistrySettings.GetAllSettings(), FSettingsTree)
            Catch ex As Exceptions.SolroTecException
                ' Mono keeps one handle per key path: a reader or writer of this key (or of a key above it)
                ' closes the cached reader's with its own, so the reader is opened anew.
                m_CurrentUserRegistrySettings = New FCurrentUserRegistrySettings(m_RegistryBasePath, True)
                ' The retry is not wrapped, so if the fresh reader also fails, the exception
                ' reaches the caller.
                tree = CType(m_CurrentUserRegistrySettings.GetAllSettings(), FSettingsTree)
            End Try
            If tree Is Nothing Then
                Return [Default]
            Else
                ' Walks app, then section, then key, and a missing node at any level returns
                ' Default; for example, TrayGuid's read of PPS, PPS32, MyGuid finds node PPS, then
                ' its child PPS32, then the leaf MyGuid.
                Dim appNode = tree.FindNode(AppName, True)
                If appNode Is Nothing Then
                    Return [Default]
                Else
                    Dim sectionNode = appNode.FindNode(Section, True)
                    If sectionNode Is Nothing Then
                        Return [Default]
                    Else
                        Dim value = sectionNode.FindData(Key, True)
                        If value Is Nothing Then
                            Return [Default]
                        Else
                            Return value.Value
                        End If
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Set the current user's per-application per-section per-key setting
    ''' </summary>
    Public Sub SaveSetting(ByVal AppName As String, ByVal Section As String, ByVal Key As String, ByVal Setting As String) Implements ISettingsAdapter.SaveSetting
        ' For example, AppName "AS" and Section "AppVars" give Software\SELNOTIX\Legacy\AS\AppVars,
        ' with Key as the value name.
        Dim basePath As String = String.Format("{0}\{1}\{2}", m_RegistryBasePath, AppName, Section)
        ' Opened fresh for each save rather than reusing the cached reader, and rooted at the
        ' section, so the key is a direct leaf of the tree it returns.
        Dim registrySettings As New FCurrentUserRegistrySettings(basePath, True, True)
        If registrySettings IsNot Nothing Then
            Dim settingsTree = CType(registrySettings.GetAllSettings(), FSettingsTree)
            Dim settingsLeaf As FSettingsLeaf = settingsTree.FindData(Key, True)
            ' A key not yet present is added to the tree and written as a new value, while an
            ' existing one is updated in place, so saving twice leaves one value holding the
            ' latest setting.
            If settingsLeaf Is Nothing Then
                settingsLeaf = New FSettingsLeaf(Key, Setting, settingsTree)
                settingsTree.AddItem(settingsLeaf)
                registrySettings.WriteSettings(settingsLeaf)
            Else
                registrySettings.UpdateValue(settingsLeaf, Setting)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Look for the current user's particular app variable setting
    ''' </summary>
    Public Function GetCurrentUserAppVarSetting(ByVal Key As String, Optional ByVal [Default] As String = "") Implements ISettingsAdapter.GetCurrentUserAppVarSetting
        ' App variables live under AS\AppVars, so this reads the same value that
        ' SaveCurrentUserAppVarSetting writes.
        Return GetSetting("AS", "AppVars", Key, [Default])
    End Function

    ''' <summary>
    ''' Set the current user's particular app variable setting
    ''' </summary>
    Public Sub SaveCurrentUserAppVarSetting(ByVal Key As String, ByVal Setting As String) Implements ISettingsAdapter.SaveCurrentUserAppVarSetting
        SaveSetting("AS", "AppVars", Key, Setting)
    End Sub

    ''' <summary>
    ''' Look for the Local Machine's particular app variable setting
    ''' </summary>
    Public Function GetLocalMachineAppVarSetting(ByVal Key As String, Optional ByVal [Default] As String = "") Implements ISettingsAdapter.GetLocalMachineAppVarSetting
        ' Only this one key is answered, always as "FALSE", without consulting any store or
        ' Default; every other key throws NotSupportedException.
        If Key = "USESERVERNAVCONNECT" Then
            Return "FALSE"
        Else
            Throw New NotSupportedException
        End If
    End Function

    ''' <summary>
    ''' Set the Local Machine's particular app variable setting
    ''' </summary>
    Public Sub SaveLocalMachineAppVarSetting(ByVal Key As String, ByVal Setting As String) Implements ISettingsAdapter.SaveLocalMachineAppVarSetting
        Throw New NotSupportedException
    End Sub

    Public Function GetBorderConnectionString(ByVal BorderCycle As SelnoTix.Domain.ASInterfaces.EntityInterfaces.IBorderDataSet) As String Implements ISettingsAdapter.GetBorderConnectionString
        Dim borders As SelnoTix.Domain.ASInterfaces.EntityInterfaces.IBorderDataSets = EApplicationAccessor.GenericInstance.ApplicationSettings.GetInstalledBorderData()
        ' Matches by Name, not by object identity, and returns the application settings'
        ' connection string for the first installed data set with that name; no match gives
        ' String.Empty.
        For Each installedBorderDataSet In borders.GetAllBorderDataSets
            If installedBorderDataSet.Name = BorderCycle.Name Then
                Return EApplicationAccessor.GenericInstance.ApplicationSettings.GetBorderConnectionString(installedBorderDataSet)
            End If
        Next

        Return String.Empty
    End Function

    Public Sub SaveBorderConnectionString(ByVal ConnectionString As String) Implements ISettingsAdapter.SaveBorderConnectionString
        Throw New NotSupportedException
    End Sub

    Public Function GetCurrentUser() As ASInterfaces.UserInterfaces.IUser Implements ISettingsAdapter.GetCurrentUser
        Return EApplicationAccessor.GenericInstance.ApplicationSettings.GetCurrentUser()
    End Function

    Public Function GetUserByUsername(ByVal Username As String) As ASInterfaces.UserInterfaces.IUser Implements ISettingsAdapter.GetUserByUsername
        s_Log.DebugFormat("Looking for username {0} which in ToUpper is: {1}", Username, Username.ToUpper)
        Dim foundUser As ASInterfaces.UserInterfaces.IUser = Nothing
        ' Searches account by account in installed order, over the users that GetUsers groups
        ' under each; names are compared upper-cased with the invariant culture, so the first
        ' match wins regardless of case.
        For Each account In EApplicationAccessor.GenericInstance.ApplicationSettings.GetInstalledAccounts
            Dim accountUsers As IEnumerable(Of ASInterfaces.UserInterfaces.IUser) = GetUsers(account)

            If accountUsers IsNot Nothing Then
                For Each accountUser In accountUsers
                    If accountUser.UserName.UserName.ToUpperInvariant = Username.ToUpperInvariant Then
                        Return accountUser
                    End If
                Next
            End If
        Next
        ' foundUser is never assigned, so reaching this point always returns Nothing after the
        ' warning.
        s_Log.Warning("Unable to find the specified user")
        Return foundUser
    End Function

    Public Function GetCurrentAccount() As ASInterfaces.UserInterfaces.IAccount Implements ISettingsAdapter.GetCurrentAccount
        Return EApplicationAccessor.GenericInstance.ApplicationSettings.GetCurrentUser.CurrentAccount()
    End Function

    Public Sub SetCurrentAccount(ByVal Account As ASInterfaces.UserInterfaces.IAccount) Implements ISettingsAdapter.SetCurrentAccount
        EApplicationAccessor.GenericInstance.ApplicationSettings.GetCurrentUser().CurrentAccount = Account
    End Sub
    Public Function GetAccountByPPSName(ByVal PPSName As String) As ASInterfaces.UserInterfaces.IAccount Implements ISettingsAdapter.GetAccountByPPSName
        For Each account In EApplicationAccessor.GenericInstance.ApplicationSettings.GetInstalledAccounts
            ' Case-insensitive comparison through invariant upper-casing; the first installed
            ' account with that name is returned, or Nothing if none matches.
            If account.Name.ToUpper(Globalization.CultureInfo.InvariantCulture) = PPSName.ToUpper(Globalization.CultureInfo.InvariantCulture) Then
                Return account
            End If
        Next
        Return Nothing
    End Function

    Public Function GetAccountByICAOId(ByVal AccountICAOId As String) As ASInterfaces.UserInterfaces.IAccount Implements ISettingsAdapter.GetAccountByICAOId
        For Each account In EApplicationAccessor.GenericInstance.ApplicationSettings.GetInstalledAccounts
            ' Same matching as GetAccountByPPSName, applied to ICAO_ID.
            If account.ICAO_ID.ToUpper(Globalization.CultureInfo.InvariantCulture) = AccountICAOId.ToUpper(Globalization.CultureInfo.InvariantCulture) Then
                Return account
            End If
        Next
        Return Nothing
    End Function

    Public Function GetUser(ByVal Account As ASInterfaces.UserInterfaces.IAccount, Optional notMasterUser As Boolean = False) As ASInterfaces.UserInterfaces.IUser Implements ISettingsAdapter.GetUser
        Return GetUserByAccountId(Account.AccountId, notMasterUser)
    End Function

    Public Function GetUsers(ByVal Account As ASInterfaces.UserInterfaces.IAccount) As IEnumerable(Of ASInterfaces.UserInterfaces.IUser)
        Return GetUsersByAccountId(Account.AccountId)
    End Function

    Private Function GetUserByAccountId(ByVal AccountId As Integer, Optional notMasterUser As Boolean = False) As ASInterfaces.UserInterfaces.IUser
        ' Returns the first installed user whose current account has this id. With notMasterUser
        ' set, users whose upper-cased name contains MASTERUSER are passed over and the scan
        ' continues; for example, with MasterUser1 listed before OPS1 on account 5, the default
        ' returns MasterUser1 and notMasterUser returns OPS1. No match gives Nothing.
        For Each user In EApplicationAccessor.GenericInstance.ApplicationSettings.GetAllInstalledUsers
            If user.CurrentAccount.AccountId = AccountId Then
                If notMasterUser = True Then
                    If Not user.UserName.UserName.ToUpper.Contains("MASTERUSER") Then
                        Return user
                    End If
                Else
                    Return user
                End If
            End If
        Next

        Return Nothing
    End Function

    Private Function GetUsersByAccountId(ByVal AccountId As Integer) As IEnumerable(Of ASInterfaces.UserInterfaces.IUser)
        ' Collects every installed user on the account, in installed order; an account with no
        ' users yields an empty list rather than Nothing.
        Dim users = New List(Of ASInterfaces.UserInterfaces.IUser)
        For Each user In EApplicationAccessor.GenericInstance.ApplicationSettings.GetAllInstalledUsers
            If user.CurrentAccount.AccountId = AccountId Then
                users.Add(user)
            End If
        Next

        Return users
    End Function

    ''' <summary>
    ''' Gets specific user's password based on the account.
    ''' </summary>
    ''' <param name="Account">The User's account for which to get the PW.</param>
    ''' <value>Password as string and the user to set the passport to. </value>
    ''' <returns>Password as string</returns>
    ''' <remarks> Setting Password is not implemented.</remarks>
    Public Property Password(ByVal Account As ASInterfaces.UserInterfaces.IAccount) As String Implements ISettingsAdapter.Password
        Get
            Dim p As String = String.Empty
            ' A Nothing account falls back to the current account; the password then comes from
            ' the first user found for that account id, master users included, and is empty when
            ' no such user exists.
            If Account Is Nothing Then
                Account = GetCurrentAccount()
            End If

            Dim au = GetUserByAccountId(Account.AccountId)

            If au IsNot Nothing Then p = au.Password()
            Return p
        End Get
        Set(ByVal value As String)
            Throw New NotImplementedException
        End Set
    End Property

    ''' <param name="Account">Account being used so the PPS Installation location can be returned.</param>
    ''' <value>Setting the PPS Location is not implemented.</value>
    ''' <remarks>Setting the PPS Location is not implemented.</remarks>
    Public Property PPSDir(ByVal Account As ASInterfaces.UserInterfaces.IAccount) As String Implements ISettingsAdapter.PPSDir
        Get
            ' Both directions throw, so callers cannot read a PPS directory from this adapter.
            Throw New NotImplementedException
        End Get
        Set(ByVal value As String)
            Throw New NotImplementedException
        End Set
    End Property

    ''' <param name="Account">The user account to use</param>
    ''' <value>Setting the Assets dir is not implemented.</value>
    ''' <remarks>Setting the Assets installation directory is not implemented.</remarks>
    Public Property AssetsDir(ByVal Account As ASInterfaces.UserInterfaces.IAccount) As String Implements ISettingsAdapter.AssetsDir
        Get
            Dim adir As String = String.Empty
            If Account IsNot Nothing Then
                ' Account.Path must be an ASPath, because CType throws InvalidCastException
                ' otherwise; a Nothing account gives an empty string.
                adir = CType(Account.Path, SelnoTix.Utility.ASIoUtility.ASPath).Path
            End If
            Return adir
        End Get
        Set(ByVal value As String)
            Throw New NotImplementedException
        End Set
    End Property

    Public Property TrayGuid As String Implements ISettingsAdapter.TrayGuid
        Get
            Dim guid As String = ""

            ' Any failure while reading is swallowed and yields an empty GUID; a missing value
            ' gives the same empty string through GetSetting's Default.
            Try
                guid = CStr(GetSetting("PPS", "PPS32", "MyGuid"))
            Catch
            End Try

            Return guid
        End Get
        Set(value As String)
            ' Writes the value MyGuid under Software\SELNOTIX\Legacy\PPS\PPS32; unlike in the
            ' getter, errors here reach the caller.
            SaveSetting("PPS", "PPS32", "MyGuid", value)
        End Set
    End Property

    Public Property PPSName(ByVal Account As ASInterfaces.UserInterfaces.IAccount) As String Implements ISettingsAdapter.PPSName
        Get
            Dim name As String = String.Empty
            If Account IsNot Nothing Then
                ' The PPS name is simply the account name; a Nothing account gives an empty
                ' string.
                name = Account.Name()
            End If
            Return name
        End Get
        Set(ByVal value As String)
            Throw New NotImplementedException
        End Set
    End Property

    Public Property Username(ByVal Account As ASInterfaces.UserInterfaces.IAccount) As String Implements ISettingsAdapter.Username
        Get
            Dim name As String = String.Empty
            If Account IsNot Nothing Then
                ' Uses the first user for the account id, master users included; a missing user or
                ' user name gives an empty string.
                Dim au = GetUserByAccountId(Account.AccountId)
                If au IsNot Nothing AndAlso au.UserName IsNot Nothing Then
                    name = au.UserName.UserName
                End If
            End If
            Return name
        End Get
        Set(ByVal value As String)
            Throw New NotImplementedException
        End Set
    End Property

    ''' <summary>
    ''' Does nothing, so accounts passed here are not stored by this adapter.
    ''' </summary>
    Public Sub SaveAccount(ByVal Account As ASInterfaces.UserInterfaces.IAccount) Implements ISettingsAdapter.SaveAccount
    End Sub

    Public Sub UpdateUser(ByVal User As ASInterfaces.UserInterfaces.IUser, ByVal NewUser As ASInterfaces.UserInterfaces.IUser) Implements ISettingsAdapter.UpdateUser
        ' The caller's account is replaced by the installed account found from its ICAO ID, so
        ' NewUser is stored against the application's own account object; NewUser.CurrentAccount
        ' must therefore be set beforehand.
        Dim ac = EApplicationAccessor.GenericInstance.ApplicationSettings.GetAccountFromICAOName(NewUser.CurrentAccount.ICAO_ID)
        NewUser.CurrentAccount = ac

        EApplicationAccessor.GenericInstance.ApplicationSettings.UpdateUser(User, NewUser)
    End Sub

    Public Sub AddUser(ByVal NewUser As ASInterfaces.UserInterfaces.IUser) Implements ISettingsAdapter.AddUser
        Dim ac = EApplicationAccessor.GenericInstance.ApplicationSettings.GetAccountFromICAOName(NewUser.CurrentAccount.ICAO_ID)
        NewUser.CurrentAccount = ac

        EApplicationAccessor.GenericInstance.ApplicationSettings.AddUser(NewUser)
        ' After adding the user, this also refreshes the registry user list; UpdateUser does not
        ' make this second call.
        EApplicationAccessor.GenericInstance.ApplicationSettings.UpdateRegistryUsers()
    End Sub

    Public Sub ClearUser(ByVal Account As ASInterfaces.UserInterfaces.IAccount) Implements ISettingsAdapter.ClearUser
        ' Not implemented.  PPS 8 does not have the notion of "clearing" a user.
    End Sub

    Public Function GetDefaultAccount() As ASInterfaces.UserInterfaces.IAccount Implements ISettingsAdapter.GetDefaultAccount
        ' Copies the installed accounts and returns the first, so the default is whichever account
        ' is listed first; an empty list makes la(0) throw ArgumentOutOfRangeException.
        Dim la As New List(Of ASInterfaces.UserInterfaces.IAccount)(EApplicationAccessor.GenericInstance.ApplicationSettings.GetInstalledAccounts)
        Return la(0)
    End Function
    Public Function GetAccountByIndex(ByVal Index As Integer) As ASInterfaces.UserInterfaces.IAccount Implements ISettingsAdapter.GetAccountByIndex
        Dim account As ASInterfaces.UserInterfaces.IAccount = Nothing

        ' Index is matched against AccountId, not a list position, and the loop runs to the end,
        ' so if ids repeat, the last match is returned; for example, with accounts of ids 3 and 7,
        ' an index of 7 returns the second account and an index of 1 returns Nothing.
        For Each ac In EApplicationAccessor.GenericInstance.ApplicationSettings.GetInstalledAccounts
            If ac.AccountId = Index Then
                account = ac
            End If
        Next

        Return account
    End Function

   ''' <summary>
   ''' Gets the user using the username by checking all installed users
   ''' </summary>
    Public Function GetInstalledUserByUsername(ByVal Username As String) As ASInterfaces.UserInterfaces.IUser Implements ISettingsAdapter.GetInstalledUserByUsername
        s_Log.DebugFormat("Looking for username {0} which in ToUpper is: {1}", Username, Username.ToUpper)
        Dim foundUser As ASInterfaces.UserInterfaces.IUser = Nothing

        ' Scans all installed users directly instead of going account by account as
        ' GetUserByUsername does, and skips Nothing entries; the first case-insensitive invariant
        ' name match is returned, otherwise Nothing after the warning.
        For Each User In EApplicationAccessor.GenericInstance.ApplicationSettings.GetAllInstalledUsers
            If User IsNot Nothing Then
                If User.UserName.UserName.ToUpperInvariant = Username.ToUpperInvariant Then
                    Return User
                End If
            End If
        Next
        s_Log.Warning("Unable to find the specified user")
        Return foundUser
    End Function

End Class
