' Gives callers one lazily built object for reading and writing user, account, password, border
' connection and registry-style settings, while every member forwards to a single
' ISettingsAdapter. The adapter is chosen once, when Instance first builds the object: an
' ISettingsAdapter registered in ASServiceLocator wins, otherwise a PPS8SettingsAdapter is
' created. Because every call goes through that one shared adapter, the adapter that was picked
' decides what works, what returns defaults and what throws. GetSettingsLegacyType works
' differently: it picks a settings selector the same way, but afresh on each call.
Imports SelnoTix.Domain.ASInterfaces.DependencyInjection
Imports SelnoTix.Domain.ASInterfaces.EntityInterfaces
Imports SelnoTix.Utility.ASErrorHandling
Imports Unity

''' Primarily used for settings relating to the user:
''' o The current logged in user's credentials
''' o The current border data set in use by the user
Public Class MSettingsManager

    ''' <summary>
    ''' Single instance handed out by Instance; it is Nothing until the first call.
    ''' </summary>
    Private Shared m_Instance As MSettingsManager
    ''' <summary>
    ''' Shared adapter that every member forwards to; only the private constructor assigns it, so it
    ''' stays Nothing until Instance has run once.
    ''' </summary>
    Private Shared m_Adapter As ISettingsAdapter
    Private Shared s_Log As ASLog = ASLogManager.Instance.GetLogger(GetType(MSettingsManager))
    Private Shared hasWrittenSettingsType As Boolean = False

    ''' <summary>
    ''' Private, so the only way to get an object is through Instance, which makes sure the adapter
    ''' is resolved before any forwarding member can run.
    ''' </summary>
    Private Sub New()
        ' Not intended to be called outside of self.
        m_Adapter = GetSettingsAdapter()
    End Sub

    Public Shared Function Instance() As MSettingsManager
        ' Lazy creation: the first call builds the object and resolves the adapter, and later
        ' calls return that same object, so a service registered in ASServiceLocator after the
        ' first call is not picked up.
        If m_Instance Is Nothing Then
            m_Instance = New MSettingsManager
        End If
        Return m_Instance
    End Function

    ''' <summary>
    ''' Declared without As, so the value passes through as Object; the adapter's own property type
    ''' decides what actually comes back or is accepted.
    ''' </summary>
    Public Property Password(ByVal Account As ASInterfaces.UserInterfaces.IAccount)
        Get
            Return m_Adapter.Password(Account)
        End Get
        Set(ByVal value)
            m_Adapter.Password(Account) = value
        End Set
    End Property

    Public Property PPSName(ByVal Account As ASInterfaces.UserInterfaces.IAccount)
        Get
            Return m_Adapter.PPSName(Account)
        End Get
        Set(ByVal value)
            m_Adapter.PPSName(Account) = value
        End Set
    End Property


    Public Property PPSDir(ByVal Account As ASInterfaces.UserInterfaces.IAccount)
        Get
            Return m_Adapter.PPSDir(Account)
        End Get
        Set(ByVal value)
            m_Adapter.PPSDir(Account) = value
        End Set
    End Property

    Public Property AssetsDir(ByVal Account As ASInterfaces.UserInterfaces.IAccount)
        Get
            Return m_Adapter.AssetsDir(Account)
        End Get
        Set(ByVal value)
            m_Adapter.AssetsDir(Account) = value
        End Set
    End Property

    Public Property TrayGuid As String
        Get
            Return m_Adapter.TrayGuid
        End Get
        Set(ByVal value As String)
            m_Adapter.TrayGuid = value
        End Set
    End Property
    ''' <summary>
    ''' Also returns Object; whether a missing key yields Default depends on the adapter, and
    ''' PPS8SettingsAdapter, for example, falls back to Default when the app, section or key is
    ''' missing.
    ''' </summary>
    Public Function GetSetting(ByVal AppName As String, ByVal Section As String, ByVal Key As String, Optional ByVal [Default] As String = "")
        Return m_Adapter.GetSetting(AppName, Section, Key, [Default])
    End Function

    Public Sub SaveSetting(ByVal AppName As String, ByVal Section As String, ByVal Key As String, ByVal Setting As String)
        m_Adapter.SaveSetting(AppName, Section, Key, Setting)
    End Sub

    Public Function GetCurrentUserAppVarSetting(ByVal Key As String, Optional ByVal [Default] As String = "")
        Return m_Adapter.GetCurrentUserAppVarSetting(Key, [Default])
    End Function

    Public Sub SaveCurrentUserAppVarSetting(ByVal Key As String, ByVal Setting As String)
        m_Adapter.SaveCurrentUserAppVarSetting(Key, Setting)
    End Sub

    Public Function GetLocalMachineAppVarSetting(ByVal Key As String, Optional ByVal [Default] As String = "")
        Return m_Adapter.GetLocalMachineAppVarSetting(Key, [Default])
    End Function

    Public Sub SaveLocalMachineAppVarSetting(ByVal Key As String, ByVal Setting As String)
        m_Adapter.SaveLocalMachineAppVarSetting(Key, Setting)
    End Sub

    Public Function GetBorderConnectionString(ByVal BorderCycle As IBorderDataSet) As String
        Return m_Adapter.GetBorderConnectionString(BorderCycle)
    End Function

    Public Sub SaveBorderConnectionString(ByVal ConnectionString As String)
        m_Adapter.SaveBorderConnectionString(ConnectionString)
    End Sub

    Private Function GetSettingsAdapter() As ISettingsAdapter
        Dim adapter As ISettingsAdapter
        ' A registration in the service locator takes precedence; the PPS8 adapter, backed by the
        ' registry and application settings, is used only when none exists.
        If ASServiceLocator.Services.IsRegistered(GetType(ISettingsAdapter)) = True Then
            adapter = ASServiceLocator.Services.Resolve(Of ISettingsAdapter)()
        Else
            adapter = New PPS8SettingsAdapter
        End If
        Return adapter
    End Function

    Public Function GetCurrentUser() As ASInterfaces.UserInterfaces.IUser
        Return m_Adapter.GetCurrentUser()
    End Function

    Public Function GetUserByUsername(ByVal Username As String) As ASInterfaces.UserInterfaces.IUser
        Return m_Adapter.GetUserByUsername(Username)
    End Function

    Public Function GetInstalledUserByUsername(ByVal Username As String) As ASInterfaces.UserInterfaces.IUser
        Return m_Adapter.GetInstalledUserByUsername(Username)
    End Function

    Public Function GetUser(ByVal Account As ASInterfaces.UserInterfaces.IAccount, Optional notMasterUser As Boolean = False) As ASInterfaces.UserInterfaces.IUser
        Return m_Adapter.GetUser(Account, notMasterUser)
    End Function

    Public Sub UpdateUser(ByVal User As ASInterfaces.UserInterfaces.IUser, ByVal NewUser As ASInterfaces.UserInterfaces.IUser)
        m_Adapter.UpdateUser(User, NewUser)
    End Sub

    Public Sub AddUser(ByVal NewUser As ASInterfaces.UserInterfaces.IUser)
        m_Adapter.AddUser(NewUser)
    End Sub

    Public Sub ClearUser(ByVal Account As ASInterfaces.UserInterfaces.IAccount)
        m_Adapter.ClearUser(Account)
    End Sub
    Public Function GetAccountByPPSName(ByVal PPSName As String) As ASInterfaces.UserInterfaces.IAccount
        Return m_Adapter.GetAccountByPPSName(PPSName)
    End Function

    Public Function GetAccountByICAOId(ByVal AccountICAOId As String) As ASInterfaces.UserInterfaces.IAccount
        Return m_Adapter.GetAccountByICAOId(AccountICAOId)
    End Function

    Public Function GetCurrentAccount() As ASInterfaces.UserInterfaces.IAccount
        Return m_Adapter.GetCurrentAccount()
    End Function

    Public Sub SetCurrentAccount(ByVal Account As ASInterfaces.UserInterfaces.IAccount)
        m_Adapter.SetCurrentAccount(Account)
    End Sub

    Public Sub SaveAccount(ByVal Account As ASInterfaces.UserInterfaces.IAccount)
        m_Adapter.SaveAccount(Account)
    End Sub
    Public Function GetDefaultAccount() As ASInterfaces.UserInterfaces.IAccount
        Return m_Adapter.GetDefaultAccount
    End Function
    ''' <summary>
    ''' Default property, so manager(account) reads or writes a user name; it in turn indexes the
    ''' adapter with the account through the adapter's own default member.
    ''' </summary>
    Public Default Property Username(ByVal Account As ASInterfaces.UserInterfaces.IAccount)
        Get
            Return m_Adapter(Account)
        End Get
        Set(ByVal value)
            m_Adapter(Account) = value
        End Set
    End Property

    Public Function GetAccountByIndex(ByVal Index As Integer) As ASInterfaces.UserInterfaces.IAccount
        Return m_Adapter.GetAccountByIndex(Index)
    End Function

    Public Function GetSettingsLegacyType() As SettingsLegacyTypes
        Dim selector As ISettingsSelector
        ' Resolved on every call rather than cached, so a selector registered later is seen here
        ' even though the adapter stays fixed; without a registration, a RegistrySettingsSelector
        ' decides the type.
        If ASServiceLocator.Services.IsRegistered(GetType(ISettingsSelector)) = True Then
            selector = ASServiceLocator.Services.Resolve(Of ISettingsSelector)()
        Else
            selector = New RegistrySettingsSelector
        End If

        Return selector.GetSettingsType()
    End Function

End Class
