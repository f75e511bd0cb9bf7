' Maps account and user records onto the domain account, user and user-name interfaces, and gives
' this assembly access to its string resources and settings. A LegacyPPSUser keeps its name as a
' LegacyPPSUserName, which splits the raw string into a three-character account prefix and the
' remaining name part. The user sorts by account name plus user name but tests equality by Id
' alone. Strings reads named entries through one lazily created ResourceManager, and MySettings
' exposes a shared synchronized instance with two service-address settings.
Imports System.ComponentModel
Imports SelnoTix.Domain
Imports ASInterfaces.UserInterfaces
Imports SelnoTix.Utility

''' <summary>
''' The constructor fixes the account's identity, name, validity and directory. Afterwards only the
''' auto-upload flag can change, and the two alternate-filing members throw instead of answering.
''' </summary>
Public Class LegacyPPSAccount
    Implements ASInterfaces.UserInterfaces.IAccount

#Region "Interface properties"
    Public ReadOnly Property AccountId As Long Implements ASInterfaces.UserInterfaces.IAccount.AccountId
        Get
            Return m_AccountId
        End Get
    End Property
    Dim m_AccountId As Long

    Public ReadOnly Property ICAO_ID As String Implements ASInterfaces.UserInterfaces.IAccount.ICAO_ID
        Get
            Return m_ICAO_ID
        End Get
    End Property
    Dim m_ICAO_ID As String

    Public ReadOnly Property IsValid As Boolean Implements ASInterfaces.UserInterfaces.IAccount.IsValid
        Get
            Return m_IsValid

        End Get
    End Property
    Dim m_IsValid As Boolean


    Public ReadOnly Property Name As String Implements ASInterfaces.UserInterfaces.IAccount.Name
        Get
            Return m_Name

        End Get
    End Property
    Dim m_Name As String


    Public ReadOnly Property Path As ASIoUtility.ASDirectory Implements ASInterfaces.UserInterfaces.IAccount.Path
        Get
            Return m_Path
        End Get
    End Property
    Dim m_Path As ASIoUtility.ASDirectory

    ''' <summary>
    ''' This is the only writable account member. It starts False from the constructor and is not
    ''' derived from any other field.
    ''' </summary>
    Public Property IsActiveAutoUploadAccount As Boolean Implements ASInterfaces.UserInterfaces.IAccount.IsActiveAutoUploadAccount
        Get
            Return m_IsActiveAutoUploadAccount
        End Get
        Set
            m_IsActiveAutoUploadAccount = Value
        End Set
    End Property
    Dim m_IsActiveAutoUploadAccount As Boolean
#End Region

#Region "New"
    ''' <summary>
    ''' Copies the arguments into the backing fields without checks. A Nothing Name or Path is
    ''' stored as given and only surfaces when a member such as IsFSPAccount reads it.
    ''' </summary>
    Public Sub New(AccountId As Long, ICAO_ID As String, IsValid As Boolean, Name As String, Path As ASIoUtility.ASDirectory)
        m_AccountId = AccountId
        m_ICAO_ID = ICAO_ID
        m_IsValid = IsValid
        m_Name = Name
        m_Path = Path
        ' Set explicitly so that a new account always starts out not marked for automatic upload.
        m_IsActiveAutoUploadAccount = False
    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' Points to FSP account.
    ''' </summary>
    Public ReadOnly Property IsFSPAccount() As Boolean Implements ASInterfaces.UserInterfaces.IAccount.IsFSPAccount
        Get
            ' This is a culture-sensitive, case-sensitive prefix test on Name. "FSP12" gives True,
            ' while "fsp12" and "XFSP" give False; a Nothing Name throws NullReferenceException.
            Return (Name.StartsWith("FSP"))
        End Get
    End Property
    Public ReadOnly Property EnableAlternateFilingAccount As Boolean Implements ASInterfaces.UserInterfaces.IAccount.EnableAlternateFilingAccount
        Get
            ' Each read raises NotSupportedException, as does AlternateFilingAccount below, so
            ' code working through IAccount must not read either member on this type.
            Throw New NotSupportedException()
        End Get
    End Property
    Public ReadOnly Property AlternateFilingAccount As ASInterfaces.UserInterfaces.IAccount Implements ASInterfaces.UserInterfaces.IAccount.AlternateFilingAccount
        Get
            Throw New NotSupportedException()
        End Get
    End Property

#End Region


End Class

''' <summary>
''' Built from an id, a raw user name, a plain password, an account and a validity flag. Id, name,
''' password and validity are then fixed; only the current account can be swapped.
''' </summary>
Public Class LegacyPPSUser
    Implements IUser

#Region "Constructors"

    Public Sub New(ByVal id As Long, ByVal userName As String, ByVal password As String, ByVal currentAccount As ASInterfaces.UserInterfaces.IAccount, ByVal isValid As Boolean)
        Me.m_Id = id
        ' Wraps the raw string so IUserName callers get the prefix and name split. A Nothing or
        ' short string is accepted here and only fails when AccountPrefix or NamePart is read.
        m_UserName = New LegacyPPSUserName(userName)
        Me.m_Password = password
        Me.m_CurrentAccount = currentAccount
        Me.m_IsValid = isValid
    End Sub

#End Region



#Region "Interface Properties"

    Public Function CompareTo(other As IUser) As Integer Implements IUser.CompareTo

        ' A non-null user sorts after Nothing.
        If (other Is Nothing) Then
            Return 1
        End If
        ' If either side lacks an account or a user name, the two users compare as 0 instead of
        ' throwing.
        If ((m_CurrentAccount Is Nothing OrElse m_UserName Is Nothing) OrElse (other.CurrentAccount Is Nothing OrElse other.UserName Is Nothing)) Then
            Return 0
        End If
        ' Joined with no separator. Account "ACC" with user "ABCjoe" yields "ACCABCjoe", and
        ' account "AC" with user "CABCjoe" yields the same string, so those two compare as 0.
        Dim accountAndUsername As String = (m_CurrentAccount.Name & m_UserName.UserName)
        Dim otherAccountAndUsername As String = (other.CurrentAccount.Name & other.UserName.UserName)

        ' Ordinal means the strings are compared by UTF-16 code units with no culture rules.
        ' Uppercase sorts before lowercase, so "ACCZed" comes before "ACCann", and "ACCann" comes
        ' before "ACCjoe".
        Return String.Compare(accountAndUsername, otherAccountAndUsername, StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Returns the raw string, including the three-character prefix; unlike AccountPrefix it does
    ''' not require a valid name.
    ''' </summary>
    Public ReadOnly Property UserNameString As String Implements IUser.UserNameString
        Get
            Return Me.m_UserName.UserName
        End Get
    End Property

#End Region

#Region "Interface Methods"

    ''' <summary>
    ''' Equality rests on Id alone, so two users with different names or accounts but the same Id
    ''' are equal, even where CompareTo gives them a non-zero result.
    ''' </summary>
    Public Function Equals(other As IUser) As Boolean Implements IUser.Equals
        If (other Is Nothing) Then
            Return False
        End If
        Return (Me.Id = other.Id)
    End Function

#End Region

#Region "Type-safe Interface Methods"

    ''' <summary>
    ''' Same Id-only rule, for callers holding the concrete type.
    ''' </summary>
    Public Function Equals(other As LegacyPPSUser) As Boolean

        If (other Is Nothing) Then
            Return False
        End If
        Return (Me.Id = other.Id)
    End Function

    ''' <summary>
    ''' Built from Id only, in line with both Equals overloads.
    ''' </summary>
    Public Function GetHashCode() As Integer

        Return Me.Id.GetHashCode()
    End Function

#End Region

#Region "Member variables "

    Private ReadOnly m_Id As Long
    Private ReadOnly m_UserName As ASInterfaces.UserInterfaces.IUserName
    ''' <summary>
    ''' Held as given; Password and EncodedPassword return only encoded forms of it.
    ''' </summary>
    Private ReadOnly m_Password As String
    ''' <summary>
    ''' The only mutable field. It is replaced through CurrentAccount and may be Nothing, which
    ''' CompareTo handles separately.
    ''' </summary>
    Private m_CurrentAccount As ASInterfaces.UserInterfaces.IAccount
    Private ReadOnly m_IsValid As Boolean

#End Region

#Region "Interfaces"

    Public Property CurrentAccount() As ASInterfaces.UserInterfaces.IAccount Implements IUser.CurrentAccount
        Get
            Return Me.m_CurrentAccount
        End Get
        Set(ByVal Value As ASInterfaces.UserInterfaces.IAccount)
            Me.m_CurrentAccount = Value
        End Set
    End Property

    Public ReadOnly Property IsValid() As Boolean Implements IUser.IsValid
        Get
            Return Me.m_IsValid
        End Get
    End Property

    ''' <summary>
    ''' The setter that IUser requires throws NotSupportedException, so Id keeps the value passed to
    ''' the constructor.
    ''' </summary>
    Public Property Id() As Long Implements IUser.Id
        Get
            Return Me.m_Id
        End Get
        Set(ByVal value As Long)
            Throw New NotSupportedException()
        End Set
    End Property

    ''' <summary>
    ''' Encodes on every read: the UTF-8 bytes of the stored password are turned into Base64, so
    ''' "pw" becomes "cHc=". A Nothing password makes GetBytes throw ArgumentNullException.
    ''' </summary>
    Public ReadOnly Property Password() As String Implements IUser.Password
        Get
            Dim writtenBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(Me.m_Password)
            Return System.Convert.ToBase64String(writtenBytes)
        End Get
    End Property

    Public ReadOnly Property UserName() As ASInterfaces.UserInterfaces.IUserName Implements IUser.UserName
        Get
            Return Me.m_UserName
        End Get
    End Property

    ''' <summary>
    ''' Any read throws NotImplementedException, so code handling IUser in general must not touch
    ''' this on this type.
    ''' </summary>
    Public ReadOnly Property UserLicense() As ASInterfaces.UserInterfaces.IUserLicense Implements IUser.UserLicense
        Get
            Throw New NotImplementedException("License access for legacy user class is not implemented.")
        End Get
    End Property

#End Region

#Region "Member methods "

    Public ReadOnly Property EncodedPassword As String Implements IUser.EncodedPassword
        Get
            ' "#" and Password (the Base64 of the UTF-8 bytes): the form the registry keeps and its reader decodes.
            Return "#" & Password
        End Get
    End Property

#End Region

End Class

''' <summary>
''' Wraps a user name string and splits it at position 3 into an account prefix and a name part.
''' Both getters require IsValid and both setters throw, so the split is fixed by the constructor
''' string.
''' </summary>
Public Class LegacyPPSUserName
    Implements ASInterfaces.UserInterfaces.IUserName, INotifyPropertyChanged

#Region "Constructor"

    Public Sub New(ByVal Username As String)
        Me.m_UserName = Username

    End Sub

#End Region

#Region "Interface Properties"

    Public Property AccountPrefix() As String Implements ASInterfaces.UserInterfaces.IUserName.AccountPrefix
        Get

            If Me.IsValid Then
                ' The first three characters, so "ABCjoe" gives "ABC".
                Return Me.m_UserName.Substring(0, 3)
            Else
                ' An empty string, Nothing, or a name of three characters or fewer ends here with
                ' a plain Exception.
                Throw New Exception("Username not valid")
            End If

        End Get
        Set(ByVal value As String)
            Throw New NotSupportedException()
        End Set
    End Property

    Public ReadOnly Property IsValid As Boolean Implements ASInterfaces.UserInterfaces.IUserName.IsValid
        Get
            If String.IsNullOrEmpty(Me.m_UserName) Then Return False
            ' Valid means at least four characters, so both a full three-character prefix and a
            ' non-empty name part exist. "ABC" is invalid and "ABCj" is valid.
            If Me.m_UserName.Length <= 3 Then Return False
            Return True
        End Get
    End Property

    Public Property NamePart As String Implements ASInterfaces.UserInterfaces.IUserName.NamePart
        Get
            If Me.IsValid Then
                ' Everything after the prefix, so "ABCjoe" gives "joe"; IsValid guarantees at
                ' least one character.
                Return Me.m_UserName.Substring(3)
            Else
                Throw New Exception("Username not valid")
            End If

        End Get
        Set(ByVal value As String)
            Throw New NotSupportedException()
        End Set
    End Property

    ''' <summary>
    ''' The raw string as given, possibly Nothing; it is not validated here.
    ''' </summary>
    Public ReadOnly Property UserName As String Implements ASInterfaces.UserInterfaces.IUserName.UserName
        Get
            Return Me.m_UserName
        End Get
    End Property

#End Region

#Region "Member variables "

    Public Event PropertyChanged(obj As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    Private m_AccountPrefix As String
    Private m_IsValid As Boolean
    Private m_NamePart As String
    Private m_UserName As String

#End Region

End Class

Namespace My.Resources
''' <summary>
''' Strongly typed access to the SelnoTix.Legacy.Strings resources that hold file names, prefixes and
''' startup command parts.
''' </summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
Friend Class Strings
    
    ''' <summary>
    ''' Stays Nothing until ResourceManager is first read, then is reused for every lookup.
    ''' </summary>
    Private Shared resourceMan As Global.System.Resources.ResourceManager
    
    ''' <summary>
    ''' Nothing until Culture is set. GetString with a Nothing culture uses the current thread's UI
    ''' culture.
    ''' </summary>
    Private Shared resourceCulture As Global.System.Globalization.CultureInfo
    
    Friend Sub New()
        MyBase.New
    End Sub
    
    '<summary>
    '  Returns the cached ResourceManager instance used by this class.
    '</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            ' Lazy creation without a lock. The manager is bound to the base name and to the
            ' assembly that contains Strings, so lookups read that assembly's resources and its
            ' satellite assemblies.
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SelnoTix.Legacy.Strings", GetType(Strings).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property
    
    '<summary>
    '  Overrides the current thread's CurrentUICulture property for all
    '  resource lookups using this strongly typed resource class.
    '</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set
            ' Affects only lookups made after the assignment; setting Nothing goes back to the
            ' thread's UI culture.
            resourceCulture = value
        End Set
    End Property
    
    ''' <summary>
    ''' This and all following getters call GetString with a key equal to the property name and the
    ''' current resourceCulture, fetching again on each access. A key missing from the resources
    ''' yields Nothing rather than an exception.
    ''' </summary>
    Friend Shared ReadOnly Property ActionPrefix() As String
        Get
            Return ResourceManager.GetString("ActionPrefix", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ActionWinFileName() As String
        Get
            Return ResourceManager.GetString("ActionWinFileName", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property CompanyDataDirPrefix() As String
        Get
            Return ResourceManager.GetString("CompanyDataDirPrefix", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property FLTFileName() As String
        Get
            Return ResourceManager.GetString("FLTFileName", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property InputDataDirPrefix() As String
        Get
            Return ResourceManager.GetString("InputDataDirPrefix", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property InputDataFilePrefix() As String
        Get
            Return ResourceManager.GetString("InputDataFilePrefix", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalDataDirPrefix() As String
        Get
            Return ResourceManager.GetString("LocalDataDirPrefix", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property MainLogFilename() As String
        Get
            Return ResourceManager.GetString("MainLogFilename", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property MainLogFileNamePrefix() As String
        Get
            Return ResourceManager.GetString("MainLogFileNamePrefix", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property OutputDataDirPrefix() As String
        Get
            Return ResourceManager.GetString("OutputDataDirPrefix", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSActionCalculateFlight() As String
        Get
            Return ResourceManager.GetString("PPSActionCalculateFlight", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSActionCalculateRoutes() As String
        Get
            Return ResourceManager.GetString("PPSActionCalculateRoutes", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSActionIsAlive() As String
        Get
            Return ResourceManager.GetString("PPSActionIsAlive", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSAliveFileName() As String
        Get
            Return ResourceManager.GetString("PPSAliveFileName", resourceCulture)
        End Get
    End Property
    
    ''' <summary>
    ''' The Alternate1, Alternate2, Destination, DPP, PDP, RIF and RouteCompare entries come in
    ''' FileName and Prefix pairs. Each half is a separate lookup, so changing Culture between the
    ''' two reads can mix cultures.
    ''' </summary>
    Friend Shared ReadOnly Property PPSAlternate1FlightlogFileName() As String
        Get
            Return ResourceManager.GetString("PPSAlternate1FlightlogFileName", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSAlternate1FlightlogPrefix() As String
        Get
            Return ResourceManager.GetString("PPSAlternate1FlightlogPrefix", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSAlternate2FlightlogFileName() As String
        Get
            Return ResourceManager.GetString("PPSAlternate2FlightlogFileName", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSAlternate2FlightlogPrefix() As String
        Get
            Return ResourceManager.GetString("PPSAlternate2FlightlogPrefix", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSCommand() As String
        Get
            Return ResourceManager.GetString("PPSCommand", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSCommandPrefix() As String
        Get
            Return ResourceManager.GetString("PPSCommandPrefix", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSDestinationFlightlogFileName() As String
        Get
            Return ResourceManager.GetString("PPSDestinationFlightlogFileName", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSDestinationFlightlogPrefix() As String
        Get
            Return ResourceManager.GetString("PPSDestinationFlightlogPrefix", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSDPPFlightlogFileName() As String
        Get
            Return ResourceManager.GetString("PPSDPPFlightlogFileName", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSDPPFlightlogPrefix() As String
        Get
            Return ResourceManager.GetString("PPSDPPFlightlogPrefix", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSIniFileName() As String
        Get
            Return ResourceManager.GetString("PPSIniFileName", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSMainlogFileName() As String
        Get
            Return ResourceManager.GetString("PPSMainlogFileName", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSNameICAOIdPrefix() As String
        Get
            Return ResourceManager.GetString("PPSNameICAOIdPrefix", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSPDPFlightlogFileName() As String
        Get
            Return ResourceManager.GetString("PPSPDPFlightlogFileName", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSPDPFlightlogPrefix() As String
        Get
            Return ResourceManager.GetString("PPSPDPFlightlogPrefix", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSProgramFileName() As String
        Get
            Return ResourceManager.GetString("PPSProgramFileName", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSRIFFlightlogFileName() As String
        Get
            Return ResourceManager.GetString("PPSRIFFlightlogFileName", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSRIFFlightlogPrefix() As String
        Get
            Return ResourceManager.GetString("PPSRIFFlightlogPrefix", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSRouteCompareFileName() As String
        Get
            Return ResourceManager.GetString("PPSRouteCompareFileName", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSRouteComparePrefix() As String
        Get
            Return ResourceManager.GetString("PPSRouteComparePrefix", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSRoutesCalculationFileName() As String
        Get
            Return ResourceManager.GetString("PPSRoutesCalculationFileName", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSSharedMutexNamePrefix() As String
        Get
            Return ResourceManager.GetString("PPSSharedMutexNamePrefix", resourceCulture)
        End Get
    End Property
    
    ''' <summary>
    ''' The six PPSStartupCmd_ getters return the parts separately; nothing in this class joins them
    ''' into one command line.
    ''' </summary>
    Friend Shared ReadOnly Property PPSStartupCmd_CommonAppDataDir() As String
        Get
            Return ResourceManager.GetString("PPSStartupCmd_CommonAppDataDir", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSStartupCmd_CompanyDataDir() As String
        Get
            Return ResourceManager.GetString("PPSStartupCmd_CompanyDataDir", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSStartupCmd_LocalDataDir() As String
        Get
            Return ResourceManager.GetString("PPSStartupCmd_LocalDataDir", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSStartupCmd_MainPath() As String
        Get
            Return ResourceManager.GetString("PPSStartupCmd_MainPath", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSStartupCmd_RoamingDataDir() As String
        Get
            Return ResourceManager.GetString("PPSStartupCmd_RoamingDataDir", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PPSStartupCmd_UserTempDir() As String
        Get
            Return ResourceManager.GetString("PPSStartupCmd_UserTempDir", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property SignalDosFileName() As String
        Get
            Return ResourceManager.GetString("SignalDosFileName", resourceCulture)
        End Get
    End Property
    
    ''' <summary>
    ''' Like every getter above, it returns the resource string untouched, with no trimming or path
    ''' handling.
    ''' </summary>
    Friend Shared ReadOnly Property SignalWinFileName() As String
        Get
            Return ResourceManager.GetString("SignalWinFileName", resourceCulture)
        End Get
    End Property
End Class
End Namespace

Namespace My
<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "15.9.0.0"),  _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase
    
    ''' <summary>
    ''' The single shared instance, wrapped by ApplicationSettingsBase.Synchronized so that access
    ''' to its values from several threads is serialized. Default always returns this object.
    ''' </summary>
    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
    
#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    ''' <summary>
    ''' Records that the shutdown handler is attached, so it is added at most once.
    ''' </summary>
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
        ' Saves only when the application is set to save settings on exit.
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region
    
    Public Shared ReadOnly Property [Default]() As MySettings
        Get
            
#If _MyType = "WindowsForms" Then
               ' Double-checked: the outer test skips the lock once the handler is attached. The
               ' inner test stops a thread that waited on the lock from adding the handler a
               ' second time.
               If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
            Return defaultInstance
        End Get
    End Property
    
    <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
     Global.System.Configuration.DefaultSettingValueAttribute("http://www.service-host.example/trayws070921/errorfeedback.asmx")>  _
    Public ReadOnly Property SELNOTIX_ErrorFeedbackWS_ErrorFeedback() As String
        Get
            ' Application-scoped, so read-only at run time. The value comes from the configuration
            ' file, or from the attribute's default when the file has no entry, and the indexer's
            ' Object result is cast back to String.
            Return CType(Me("SELNOTIX_ErrorFeedbackWS_ErrorFeedback"),String)
        End Get
    End Property
    
    <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
     Global.System.Configuration.DefaultSettingValueAttribute("http://www.service-host.example/TrayWS130826/PPS2CB.asmx")>  _
    Public ReadOnly Property SELNOTIX_PPS2CBService_PPS2CB() As String
        Get
            ' Same lookup for the second service address setting.
            Return CType(Me("SELNOTIX_PPS2CBService_PPS2CB"),String)
        End Get
    End Property
End Class
End Namespace
