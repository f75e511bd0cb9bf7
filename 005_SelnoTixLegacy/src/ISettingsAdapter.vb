Imports ASInterfaces.UserInterfaces
Imports ASIoUtility
Imports SelnoTix.Domain.ASInterfaces.EntityInterfaces

Public Interface ISettingsAdapter

#Region "Settings access..."

#Region "Private Settings"

    ''' <summary>
    ''' Get a setting from any location in the registry
    ''' </summary>
    ''' <param name="AppName">The name of the setting</param>
    ''' <param name="Section">The section in which the setting is contained</param>
    ''' <param name="Key">The "key in the section identifying the setting</param>
    ''' <returns>The requested setting</returns>
    ''' <remarks></remarks>
    Function GetSetting(ByVal AppName As String, ByVal Section As String, ByVal Key As String, Optional ByVal [Default] As String = "") As Object

#Region "PPS Core Settings"

    ''' <summary>
    ''' Setting is a String while the getters return Object, so callers convert the value they read
    ''' back.
    ''' </summary>
    Sub SaveSetting(ByVal AppName As String, ByVal Section As String, ByVal Key As String, ByVal Setting As String)

#End Region 'PPS Core Settings

#Region "Settings in CURRENT_USER\Software\VB and VBA Program Settings\PPS"

    ''' <summary>
    ''' Gets an application setting from HKEY_CURRENT_USER\Software\VB and VBA Program Settings\PPS ("AppVar").
    ''' The value is recorded with GetSetting("PPS", "AppVar", Key, [default])
    ''' </summary>
    ''' <param name="Key">the Key in the AppVar-Section</param>
    ''' <param name="Default">a default value that is returned if the value has not been recorded yet.</param>
    Function GetCurrentUserAppVarSetting(ByVal Key As String, Optional ByVal [Default] As String = "") As Object
    ''' <summary>
    ''' Writes under HKEY_CURRENT_USER. A value saved here is not read by
    ''' GetLocalMachineAppVarSetting, which reads HKEY_LOCAL_MACHINE.
    ''' </summary>
    Sub SaveCurrentUserAppVarSetting(ByVal Key As String, ByVal Setting As String)

#End Region 'GetCurrentUserAppVarSetting / SaveCurrentUserAppVarSetting stuff

#Region "Settings in MachineName\HKEY_LOCAL_MACHINE\Software\VB and VBA Program Settings\PPS"

    ''' <summary>
    ''' Gets an application setting from HKEY_LOCAL_MACHINE\Software\VB and VBA Program Settings\PPS ("AppVar").
    ''' The value is recorded with GetSetting("PPS", "AppVar", Key, [default])
    ''' </summary>
    Function GetLocalMachineAppVarSetting(ByVal Key As String, Optional ByVal [Default] As String = "") As Object
    ''' <summary>
    ''' Writing under HKEY_LOCAL_MACHINE usually needs administrator rights. A standard user can get
    ''' an access error.
    ''' </summary>
    Sub SaveLocalMachineAppVarSetting(ByVal Key As String, ByVal Setting As String)

#End Region 'GetLocalMachineAppVarSetting / SaveLocalMachineAppVarSetting stuff


#End Region 'Private Settings


#Region "Accounts and Users"

#Region "Accounts"

    Function GetCurrentAccount() As IAccount
    Sub SetCurrentAccount(ByVal Account As IAccount)
    Function GetDefaultAccount() As IAccount

    ''' <summary>
    ''' Parameterized properties: each read or write needs the account, so there is one value per
    ''' account, not a single value.
    ''' </summary>
    Default Property Username(ByVal Account As IAccount) As String
    Property Password(ByVal Account As IAccount) As String
    Property PPSName(ByVal Account As IAccount) As String
    Property PPSDir(ByVal Account As IAccount) As String
    Property AssetsDir(ByVal Account As IAccount) As String

    Function GetAccountByPPSName(ByVal PPSName As String) As IAccount
    Function GetAccountByICAOId(ByVal AccountICAOId As String) As IAccount
    Function GetAccountByIndex(ByVal Index As Integer) As IAccount
    Sub SaveAccount(ByVal Account As IAccount)


#End Region 'Accounts

#Region "Installed Users (SQL)....."

    Function GetInstalledUserByUsername(ByVal Username As String) As IUser

#End Region 'Installed Users (SQL)

#Region "Users....Used during verification FOR Updating User (With new data from server) used in 'Login.vb'"
    Property TrayGuid() As String

    Function GetCurrentUser() As IUser
    Function GetUserByUsername(ByVal Username As String) As IUser
    ''' <summary>
    ''' Takes the existing user and the new data as separate arguments, not one merged object.
    ''' </summary>
    Sub UpdateUser(ByVal User As IUser, ByVal NewUser As IUser)
    Sub AddUser(ByVal NewUser As IUser)
    ''' <summary>
    ''' notMasterUser defaults to False, so a plain GetUser(Account) call leaves it off.
    ''' </summary>
    Function GetUser(ByVal Account As IAccount, Optional ByVal notMasterUser As Boolean = False) As IUser
    Sub ClearUser(ByVal Account As IAccount)

#End Region

#End Region 'Accounts and Users

#End Region  ' Settings access

#Region "SQL Connection String"

    ''' <summary>
    ''' The getter is chosen per IBorderDataSet, but SaveBorderConnectionString takes no data set
    ''' argument.
    ''' </summary>
    Function GetBorderConnectionString(ByVal ChartCycle As IBorderDataSet) As String
    Sub SaveBorderConnectionString(ByVal ConnectionString As String)
#End Region 'Sql Connection String

End Interface
