' Exposes the application's configuration as shared properties, so no instance of the class is
' needed. Named values are read and written through MSettingsManager.Instance(), and folders are
' resolved through MFileLocationsManager.Instance(); each getter calls the store again rather than
' keeping a copy. Boolean settings are stored as text flags, and each getter compares against one
' exact string, so any other text, including a different letter case, falls to the side that is
' not compared. SMTPPassword, ProxyPassword and Password pass through Encryption.ASEncode when
' saved and ASDecode when read. The later getters build executable names and command lines: they
' choose by PPSSettings.PPSVersion32Bit and the legacy settings type, and for newer types they
' write an ini file whose path becomes the command line.
Imports ASInterfaces.UserInterfaces
Imports System.IO

''' <summary>
''' Declares no fields; every member delegates to the settings or file-location managers or to
''' PPSSettings, so behaviour depends entirely on those singletons.
''' </summary>
Public Class PPS2CBSettings

	Public Shared Property PDFPrintFolder() As String
		Get
			' Arguments are a three-level key (root, group, name) followed by the fallback value
			' handed to the store.
			Return MSettingsManager.Instance().GetSetting("PPS", "PPS2PDF", "PPSToPdfDirectory", "")
		End Get
		Set(value As String)
			MSettingsManager.Instance().SaveSetting("PPS", "PPS2PDF", "PPSToPdfDirectory", value)
		End Set
	End Property

	Public Shared Property DeletePrintoutsAfterDays() As Short
		Get
			' The stored value goes through CInt and is then narrowed to Short on return, so
			' non-numeric text raises InvalidCastException and a number above 32767 raises
			' OverflowException.
			Return CInt(MSettingsManager.Instance().GetSetting("PPS", "PPS2PDF", "DeleteAfterDays", 30))
		End Get
		Set(value As Short)
			MSettingsManager.Instance().SaveSetting("PPS", "PPS2PDF", "DeleteAfterDays", value)
		End Set
	End Property

	Public Shared Property DOC2CBDir() As String
		Get
			Dim TempFile As String = ""
			Try
				' Any exception from the store is swallowed, leaving the empty string as the
				' result.
				TempFile = MSettingsManager.Instance().GetSetting("PPS", "DOC2CB", "DIR", "")
			Catch
			End Try
			Return TempFile
		End Get
		Set(value As String)
			MSettingsManager.Instance().SaveSetting("PPS", "DOC2CB", "DIR", value)
		End Set
	End Property

	Public Shared Property ShouldUseIntersectsAvoidFIRMethod() As Boolean
		Get
			Dim boolResult As Boolean
			' Boolean.TryParse ignores case and surrounding spaces, so "true", "False" and " TRUE
			' " all parse; text that does not parse yields True, the same as the default. The
			' setter stores value.ToString, which is "True" or "False", and that reads back
			' correctly.
			If Boolean.TryParse(MSettingsManager.Instance().GetSetting("PPS", "PPS2CB", "UseIntersectsAvoidFIR", "TRUE"), boolResult) Then
				Return boolResult
			End If
			Return True
		End Get
		Set(value As Boolean)
			MSettingsManager.Instance().SaveSetting("PPS", "PPS2CB", "UseIntersectsAvoidFIR", value.ToString)
		End Set
	End Property

	Public Shared ReadOnly Property DefaultDOC2CBDir() As String
		Get
			Return MFileLocationsManager.Instance().DefaultDOC2CBDir()
		End Get
	End Property

	Public Shared Property DOC2CBPromtForFilename() As Boolean
		Get
			' Starts False so that a failing store read gives False, matching the "NO" default.
			Dim TempFile As Boolean = False
			Try
				' Only the exact text "NO" gives False; "YES", "no" or any other text gives True.
				TempFile = IIf(MSettingsManager.Instance().GetSetting("PPS", "DOC2CB", "PROMPT_FOR_FILENAME", "NO") = "NO", False, True)
			Catch
			End Try
			Return TempFile
		End Get
		Set(value As Boolean)
			MSettingsManager.Instance().SaveSetting("PPS", "DOC2CB", "PROMPT_FOR_FILENAME", IIf(value, "YES", "NO"))
		End Set
	End Property

	Public Shared Property DOC2CBShowOnlyFutureFlights() As Boolean
		Get
			' Starts True so a failing read yields the same result as the "YES" default.
			Dim TempFile As Boolean = True
			Try
				' Only the exact text "NO" turns this off, so lowercase "no" still reads as True.
				TempFile = IIf(MSettingsManager.Instance().GetSetting("PPS", "DOC2CB", "SHOW_ONLY_FUTURE_FLIGHTS", "YES") = "NO", False, True)
			Catch
			End Try
			Return TempFile
		End Get
		Set(value As Boolean)
			MSettingsManager.Instance().SaveSetting("PPS", "DOC2CB", "SHOW_ONLY_FUTURE_FLIGHTS", IIf(value, "YES", "NO"))
		End Set
	End Property

	Public Shared Property DOC2CBDeleteFiles() As Boolean
		Get
			' Same rule as DOC2CBShowOnlyFutureFlights: True unless the stored text is exactly
			' "NO" or the read succeeds with "NO"; a thrown exception keeps True.
			Dim TempFile As Boolean = True
			Try
				TempFile = IIf(MSettingsManager.Instance().GetSetting("PPS", "DOC2CB", "DELETEFILES", "YES") = "NO", False, True)
			Catch
			End Try
			Return TempFile
		End Get
		Set(value As Boolean)
			MSettingsManager.Instance().SaveSetting("PPS", "DOC2CB", "DELETEFILES", IIf(value, "YES", "NO"))
		End Set
	End Property

	Public Shared Property APG_RAAutoCreate() As Boolean
		Get
			Dim TempFile As Boolean = False
			Try
				' Opposite comparison from the DOC2CB flags: only the exact text "YES" gives True,
				' and anything else, including a failing read, gives False.
				TempFile = IIf(MSettingsManager.Instance().GetSetting("PPS", "APG", "AUTOCREATE", "NO") = "YES", True, False)
			Catch
			End Try
			Return TempFile
		End Get
		Set(value As Boolean)
			MSettingsManager.Instance().SaveSetting("PPS", "APG", "AUTOCREATE", IIf(value, "YES", "NO"))
		End Set
	End Property


	Public Shared Property SMTPSendErrors() As Boolean
		Get
			' Only the exact text "FALSE" reads as False. A stored "False" or "no" therefore reads
			' as True, so values written outside this setter must use upper case.
			Return IIf(MSettingsManager.Instance().GetSetting("PPS", "PPS2CB", "SMTPSendErrors", "FALSE") = "FALSE", False, True)
		End Get
		Set(value As Boolean)
			MSettingsManager.Instance().SaveSetting("PPS", "PPS2CB", "SMTPSendErrors", IIf(value, "TRUE", "FALSE"))
		End Set
	End Property

	Public Shared Property SMTPServer() As String
		Get
			Return MSettingsManager.Instance().GetSetting("PPS", "PPS2CB", "SMTPServer", "")
		End Get
		Set(value As String)
			MSettingsManager.Instance().SaveSetting("PPS", "PPS2CB", "SMTPServer", value)
		End Set
	End Property

	Public Shared Property SMTPUsername() As String
		Get
			Return MSettingsManager.Instance().GetSetting("PPS", "PPS2CB", "SMTPUsername", "")
		End Get
		Set(value As String)
			MSettingsManager.Instance().SaveSetting("PPS", "PPS2CB", "SMTPUsername", value)
		End Set
	End Property

	Public Shared Property SMTPPassword() As String
		Get
			' The store holds the encoded form; callers always see the decoded text, and the
			' setter encodes before saving, so both sides must go through this property to stay in
			' step.
			Return Encryption.ASDecode(MSettingsManager.Instance().GetSetting("PPS", "PPS2CB", "SMTPPassword", ""))
		End Get
		Set(value As String)
			MSettingsManager.Instance().SaveSetting("PPS", "PPS2CB", "SMTPPassword", Encryption.ASEncode(value))
		End Set
	End Property


	Public Shared Property SMTPErrorEmailAddress() As String
		Get
			Return MSettingsManager.Instance().GetSetting("PPS", "PPS2CB", "SMTPErrorEmailAddress", "")
		End Get
		Set(value As String)
			MSettingsManager.Instance().SaveSetting("PPS", "PPS2CB", "SMTPErrorEmailAddress", value)
		End Set
	End Property

	Public Shared Property UseUserSQLInstance() As Boolean
		Get
			' True unless the stored text is exactly "FALSE"; a missing key gives the "TRUE"
			' default.
			Return IIf(MSettingsManager.Instance().GetSetting("PPS", "PPS2CB", "UseUserSQLInstance", "TRUE") = "FALSE", False, True)
		End Get
		Set(value As Boolean)
			MSettingsManager.Instance().SaveSetting("PPS", "PPS2CB", "UseUserSQLInstance", IIf(value, "TRUE", "FALSE"))
		End Set
	End Property

	Public Shared Property UseExternalSQLServer() As Boolean
		Get
			' Only the exact text "TRUE" enables this; a missing key or any other text reads as
			' False.
			Return IIf(MSettingsManager.Instance().GetSetting("PPS", "PPS2CB", "UseExternalSQL", "FALSE") = "TRUE", True, False)
		End Get
		Set(value As Boolean)
			MSettingsManager.Instance().SaveSetting("PPS", "PPS2CB", "UseExternalSQL", IIf(value, "TRUE", "FALSE"))
		End Set
	End Property

	Public Shared Property LocalPassword() As String
		Get
			Return MSettingsManager.Instance().GetSetting("PPS", "PPS2CB", "LOCALPASSWORD", "")
		End Get
		Set(value As String)
			MSettingsManager.Instance().SaveSetting("PPS", "PPS2CB", "LOCALPASSWORD", value)
		End Set
	End Property

	Public Shared Property LocalSettingsPassword() As String
		Get
			Return MSettingsManager.Instance().GetSetting("PPS", "PPS2CB", "LOCALSETTINGSPASSWORD", "")
		End Get
		Set(value As String)
			MSettingsManager.Instance().SaveSetting("PPS", "PPS2CB", "LOCALSETTINGSPASSWORD", value)
		End Set
	End Property

	Public Shared Property CheckIfFlightsWereDownloadedBeforeUpload() As Boolean
		Get
			' Same rule as UseExternalSQLServer: only the exact text "TRUE" gives True.
			Return IIf(MSettingsManager.Instance().GetSetting("PPS", "PPS2CB", "CheckIfFlightsWereDownloadedBeforeUpload", "FALSE") = "TRUE", True, False)
		End Get
		Set(value As Boolean)
			MSettingsManager.Instance().SaveSetting("PPS", "PPS2CB", "CheckIfFlightsWereDownloadedBeforeUpload", IIf(value, "TRUE", "FALSE"))
		End Set
	End Property


	Public Shared Property IsBlocked() As Boolean
		Get
			' Any stored text other than "NOTIBL", including an empty string, reads as blocked; a
			' missing key returns the "NOTIBL" default and so reads as not blocked.
			If MSettingsManager.Instance().GetSetting("PPS", "PPS2CB", "IBL", "NOTIBL") = "NOTIBL" Then
				Return False
			Else
				Return True
			End If
		End Get
		Set(value As Boolean)
			' Writes two keys; the getter reads only "IBL", so "BlockUser" is kept for whatever
			' else reads it and must be changed together with "IBL".
			If value Then
				MSettingsManager.Instance().SaveSetting("PPS", "PPS2CB", "IBL", "IBL")
				MSettingsManager.Instance().SaveSetting("PPS", "PPS2CB", "BlockUser", "YES")
			Else
				MSettingsManager.Instance().SaveSetting("PPS", "PPS2CB", "IBL", "NOTIBL")
				MSettingsManager.Instance().SaveSetting("PPS", "PPS2CB", "BlockUser", "NO")
			End If
		End Set
	End Property

	Public Shared Property MissionDefaultMask() As String
		Get
			Return MSettingsManager.Instance().GetSetting("PPS", "PPS2CB", "MissionDefaultMask", "000000aaaaaaaaaa")
		End Get
		Set(value As String)
			MSettingsManager.Instance().SaveSetting("PPS", "PPS2CB", "MissionDefaultMask", value)
		End Set
	End Property


	Public Shared Property MissionDefaultText() As String
		Get
			Return MSettingsManager.Instance().GetSetting("PPS", "PPS2CB", "MissionDefaultText", "yyMMdd ")
		End Get
		Set(value As String)
			MSettingsManager.Instance().SaveSetting("PPS", "PPS2CB", "MissionDefaultText", value)
		End Set
	End Property


	Public Shared Property MissionDefaultOptions() As String
		Get
			Return MSettingsManager.Instance().GetSetting("PPS", "PPS2CB", "MissionDefaultOptions", "Ready,Changed,Processing")
		End Get
		Set(value As String)
			MSettingsManager.Instance().SaveSetting("PPS", "PPS2CB", "MissionDefaultOptions", value)
		End Set
	End Property


	''' <summary>
	''' Stored in seconds but exposed in milliseconds.
	''' </summary>
	Public Shared Property IPTimeout() As Integer
		Get
			' Example: a stored "60" (also the default) returns 60 * 1000 = 60000. Non-numeric
			' text makes CInt throw InvalidCastException.
			Return CInt(MSettingsManager.Instance().GetSetting("PPS", "PPS32", "IPTimeout", "60")) * 1000
		End Get
		Set(value As Integer)
			' The reverse conversion: setting 30000 stores "30". The division is floating point,
			' so the text is whatever Double.ToString produces for value / 1000.
			MSettingsManager.Instance().SaveSetting("PPS", "PPS32", "IPTimeout", (value / 1000).ToString)
		End Set
	End Property

	Public Shared Property WorkstationGuid() As String
		Get
			' Lazily creates the identifier. The first read on a workstation with an empty or
			' missing value generates a new GUID and saves it through the setter, then the store
			' is read again so the caller gets the persisted text; later reads return that same
			' value.
			If MSettingsManager.Instance().GetSetting("PPS", "PPS32", "WSGuid", "") = "" Then PPS2CBSettings.WorkstationGuid = Guid.NewGuid.ToString
			Return MSettingsManager.Instance().GetSetting("PPS", "PPS32", "WSGuid", "")
		End Get
		Set(value As String)
			MSettingsManager.Instance().SaveSetting("PPS", "PPS32", "WSGuid", value)
		End Set
	End Property

	Public Shared Property WorkstationDescription() As String
		Get
			Return MSettingsManager.Instance().GetSetting("PPS", "PPSTray", "WorkstationDescription", "")
		End Get
		Set(value As String)
			MSettingsManager.Instance().SaveSetting("PPS", "PPSTray", "WorkstationDescription", value)
		End Set
	End Property

	Public Shared Property ContactName() As String
		Get
			Return MSettingsManager.Instance().GetSetting("PPS", "PPSTray", "ContactName", "")
		End Get
		Set(value As String)
			MSettingsManager.Instance().SaveSetting("PPS", "PPSTray", "ContactName", value)
		End Set
	End Property

	Public Shared Property ContactPhone() As String
		Get
			Return MSettingsManager.Instance().GetSetting("PPS", "PPSTray", "ContactPhone", "")
		End Get
		Set(value As String)
			MSettingsManager.Instance().SaveSetting("PPS", "PPSTray", "ContactPhone", value)
		End Set
	End Property

	Public Shared Property HTTPPath() As String
		Get
			Return MSettingsManager.Instance().GetSetting("PPS", "NETWORK", "HTTPPATH", "http://www.briefing.example")
		End Get
		Set(value As String)
			MSettingsManager.Instance().SaveSetting("PPS", "NETWORK", "HTTPPATH", value)
		End Set
	End Property

	Public Shared Property UseProxy() As String
		Get
			Return MSettingsManager.Instance().GetSetting("PPS", "NETWORK", "USEPROXY", "NO")
		End Get
		Set(value As String)
			MSettingsManager.Instance().SaveSetting("PPS", "NETWORK", "USEPROXY", value)
		End Set
	End Property

	Public Shared Property ProxyPort() As String
		Get
			Return MSettingsManager.Instance().GetSetting("PPS", "NETWORK", "PROXYPORT", "80")
		End Get
		Set(value As String)
			MSettingsManager.Instance().SaveSetting("PPS", "NETWORK", "PROXYPORT", value)
		End Set
	End Property

	Public Shared Property ProxyAddress() As String
		Get
			Return MSettingsManager.Instance().GetSetting("PPS", "NETWORK", "PROXYADDRESS", "10.10.10.10")
		End Get
		Set(value As String)
			MSettingsManager.Instance().SaveSetting("PPS", "NETWORK", "PROXYADDRESS", value)
		End Set
	End Property

	Public Shared Property ProxyAuth() As String
		Get
			Return MSettingsManager.Instance().GetSetting("PPS", "NETWORK", "AUTHPROXY", "NO")
		End Get
		Set(value As String)
			MSettingsManager.Instance().SaveSetting("PPS", "NETWORK", "AUTHPROXY", value)
		End Set
	End Property

	Public Shared Property ProxyUser() As String
		Get
			Return MSettingsManager.Instance().GetSetting("PPS", "NETWORK", "PROXYUSER", "")
		End Get
		Set(value As String)
			MSettingsManager.Instance().SaveSetting("PPS", "NETWORK", "PROXYUSER", value)
		End Set
	End Property

	Public Shared Property ProxyPassword() As String
		Get
			Return Encryption.ASDecode(MSettingsManager.Instance().GetSetting("PPS", "NETWORK", "PROXYPASSWORD", ""))
		End Get
		Set(value As String)
			MSettingsManager.Instance().SaveSetting("PPS", "NETWORK", "PROXYPASSWORD", Encryption.ASEncode(value))
		End Set
	End Property

	Public Shared Property UseSystemProxy() As String
		Get
			Return MSettingsManager.Instance().GetSetting("PPS", "NETWORK", "USESYSTEMPROXY", "YES")
		End Get
		Set(value As String)
			MSettingsManager.Instance().SaveSetting("PPS", "NETWORK", "USESYSTEMPROXY", value)
		End Set
	End Property

	Public Shared Property UploadLog() As Boolean
		Get
			' Only the exact text "YES" reads as True; the default is "YES", so a missing key
			' means logs are uploaded.
			Return IIf(MSettingsManager.Instance().GetSetting("PPS2CB", "Options", "UploadLog", "YES") = "YES", True, False)
		End Get
		Set(value As Boolean)
			If value Then
				' Reads the current value first and writes "YES" only when it is not already true,
				' which skips a redundant save.
				If Not UploadLog Then MSettingsManager.Instance().SaveSetting("PPS2CB", "Options", "UploadLog", "YES")
			Else
				MSettingsManager.Instance().SaveSetting("PPS2CB", "Options", "UploadLog", "NO")
			End If
		End Set
	End Property

#Region "Options Settings"

	Public Shared Property ForceSilent() As Boolean
		Get
			' Only the exact text "YES" turns silent mode on.
			Return IIf(MSettingsManager.Instance().GetSetting("PPS2CB", "Options", "ForceSilent", "NO") = "YES", True, False)
		End Get
		Set(value As Boolean)
			MSettingsManager.Instance().SaveSetting("PPS2CB", "Options", "ForceSilent", IIf(value, "YES", "NO"))
		End Set
	End Property

#End Region

#Region "Special Text Encoding"
	Public Shared Property SpecialTextEncoding() As Boolean
		Get
			' True for any stored text other than the exact "NO".
			Return IIf(MSettingsManager.Instance().GetSetting("PPS2CB", "Encoding", "Special", "NO") = "NO", False, True)
		End Get

		Set(value As Boolean)
			MSettingsManager.Instance().SaveSetting("PPS2CB", "Encoding", "Special", IIf(value, "YES", "NO"))
		End Set
	End Property
#End Region

	Public Shared Property LiveUpdateCommandSwitch() As String
		Get
			Return MSettingsManager.Instance().GetSetting("PPS2CB", "LiveUpdate", "CommandSwitch", "")
		End Get
		Set(value As String)
			MSettingsManager.Instance().SaveSetting("PPS2CB", "LiveUpdate", "CommandSwitch", value)
		End Set
	End Property

	Public Shared Property MissionPrefixFormat() As String
		Get
			' The default is a .NET custom date format: two-digit year, month and day followed by
			' an underscore.
			Return MSettingsManager.Instance().GetSetting("PPS2CB", "MissionPrefix", "Format", "yyMMdd_")

		End Get
		Set(value As String)
			MSettingsManager.Instance().SaveSetting("PPS2CB", "MissionPrefix", "Format", value)
		End Set
	End Property

	Public Shared Property missionPrefixAddHours() As Integer
		Get
			' The stored text is converted implicitly to Integer on return, so non-numeric text
			' raises InvalidCastException; the default gives 6.
			Return MSettingsManager.Instance().GetSetting("PPS2CB", "MissionPrefix", "AddHours", "6")
		End Get
		Set(value As Integer)
			MSettingsManager.Instance().SaveSetting("PPS2CB", "MissionPrefix", "AddHours", value.ToString)
		End Set
	End Property

#Region "File Directories"
	Public Shared ReadOnly Property PPSTempDir() As String
		Get
			Return MFileLocationsManager.Instance().PPSTempDir()
		End Get
	End Property

	Public Shared ReadOnly Property PPSShareDirBase() As String
		Get
			Return MFileLocationsManager.Instance().PPSShareDirBase()
		End Get
	End Property

	''' <summary>
	''' The Account argument, Nothing when omitted, is passed unchanged to MFileLocationsManager,
	''' which decides which account the folder belongs to.
	''' </summary>
	Public Shared Property AssetsDir(Optional Account As IAccount = Nothing) As String
		Get
			Return MFileLocationsManager.Instance().AssetsDir(Account)
		End Get
		Set(value As String)
			MFileLocationsManager.Instance().AssetsDir(Account) = value
		End Set
	End Property

	Public Shared Property CompanyDataDir(Optional Account As IAccount = Nothing) As String
		Get
			Return MFileLocationsManager.Instance().CompanyDataDir(Account)
		End Get
		Set(value As String)
			MFileLocationsManager.Instance().CompanyDataDir(Account) = value
		End Set
	End Property

	Public Shared ReadOnly Property MetDir() As String
		Get
			Return MFileLocationsManager.Instance().MetDir()
		End Get
	End Property

	Public Shared ReadOnly Property WXDir() As String
		Get
			Return MFileLocationsManager.Instance().WXDir()
		End Get
	End Property

	Public Shared ReadOnly Property FastRoutingExeFilePath() As String
		Get
			Return MFileLocationsManager.Instance().FastRoutingExeFilePath
		End Get
	End Property

	Public Shared ReadOnly Property CompanyGISDir(Optional ByVal Account As IAccount = Nothing) As String
		Get
			Return MFileLocationsManager.Instance().CompanyGISDir(Account)
		End Get
	End Property

	Public Shared ReadOnly Property ProgramDataGISDir() As String
		Get
			Return MFileLocationsManager.Instance().ProgramDataGISDir()
		End Get
	End Property

	Public Shared ReadOnly Property ProgramDataDir() As String
		Get
			Return MFileLocationsManager.Instance().ProgramDataDir()
		End Get
	End Property

	Public Shared ReadOnly Property CompanyConfigurationDir(Optional ByVal Account As IAccount = Nothing) As String
		Get
			Return MFileLocationsManager.Instance().CompanyConfigurationDir(Account)
		End Get
	End Property

	Public Shared ReadOnly Property PPSTrayLogDir() As String
		Get
			Return MFileLocationsManager.Instance().PPSTrayLogDir
		End Get
	End Property

	Public Shared Property PPSExecutable() As String
		Get
			Dim TempFile As String = ""
			Try
				' The stored value may be either a folder or the full path of the executable.
				TempFile = MFileLocationsManager.Instance().GetDOSPPSPath
				' When it is a folder, the executable name is appended: "pps6.exe" when
				' PPSVersion32Bit is exactly "NO", otherwise "pps.exe". A stored file path is
				' returned unchanged.
				If Directory.Exists(TempFile) Then
					If PPSSettings.PPSVersion32Bit = "NO" Then
						TempFile = Path.Combine(TempFile, "pps6.exe")
					Else
						TempFile = Path.Combine(TempFile, "pps.exe")
					End If
				End If
			Catch
			End Try
			Return TempFile
		End Get
		Set(value As String)
			' Accepts a folder as well as a file path and resolves it to the executable with the
			' same rule as the getter.
			If Directory.Exists(value) Then
				If PPSSettings.PPSVersion32Bit = "NO" Then
					value = Path.Combine(value, "pps6.exe")
				Else
					value = Path.Combine(value, "pps.exe")
				End If
			End If
			' Nothing is saved when the resolved path does not exist, so an invalid assignment is
			' silently ignored and the previous setting stays.
			If File.Exists(value) Then
				MFileLocationsManager.Instance().SaveDOSPPSPath(value)
				' Besides saving the path, the upper-cased path is passed to WritePPSDir_TXT,
				' whose errors are swallowed.
				WritePPSDir_TXT(value.ToUpper)
			End If
		End Set
	End Property

#End Region

#Region "Accounts & Users"
	Public Shared Function GetCurrentUser() As IUser
		Return MSettingsManager.Instance().GetCurrentUser
	End Function

	Public Shared Function GetUserByUserName(ByVal Username As String) As IUser
		Return MSettingsManager.Instance().GetUserByUsername(Username)
	End Function

	Public Shared Function GetCurrentAccount() As IAccount
		Return MSettingsManager.Instance().GetCurrentAccount
	End Function

	Public Shared Sub SetCurrentAccount(ByVal Account As IAccount)
		MSettingsManager.Instance().SetCurrentAccount(Account)
	End Sub

	Public Shared ReadOnly Property ThreeLetterIcaoCode() As String
		Get
			' Takes the first three characters of the current account's username; a username
			' shorter than three characters makes Substring throw ArgumentOutOfRangeException.
			Return Username(GetCurrentAccount()).Substring(0, 3)
		End Get
	End Property

	Public Shared Function GetAccountByPPSName(ByVal PPSName As String) As IAccount
		Return MSettingsManager.Instance().GetAccountByPPSName(PPSName)
	End Function

	Public Shared Function GetAccountByICAOId(ByVal AccountICAOId As String) As IAccount
		Return MSettingsManager.Instance().GetAccountByICAOId(AccountICAOId)
	End Function

	Public Shared Property Username(ByVal account As IAccount) As String
		Get
			Return MSettingsManager.Instance().Username(account)
		End Get
		Set(value As String)
			MSettingsManager.Instance().Username(account) = value
		End Set
	End Property

	Public Shared Property Password(account As IAccount) As String
		Get
			Return Encryption.ASDecode(MSettingsManager.Instance().Password(account))
		End Get
		Set(Value As String)
			MSettingsManager.Instance().Password(account) = Encryption.ASEncode(Value)
		End Set
	End Property
#End Region

	Public Shared ReadOnly Property PPSDir() As String
		Get
			Try
				' Calls the account-parameter overload below with the current account; any
				' exception, such as a failing account lookup, yields "".
				Return PPSDir(GetCurrentAccount)
			Catch ex As Exception
				Return ""
			End Try
		End Get
	End Property

	Private Sub UpdatePPSVerify()
	End Sub

	Public Shared Property PPSDir(account As IAccount) As String
		Get
			Return MFileLocationsManager.Instance().PPSDir(account)
		End Get
		Set(Value As String)
			MFileLocationsManager.Instance().PPSDir(account) = Value
		End Set
	End Property


	Public Shared Property PPSName(account As IAccount) As String
		Get
			Return MSettingsManager.Instance().PPSName(account)
		End Get
		Set(Value As String)
			MSettingsManager.Instance().PPSName(account) = Value
		End Set
	End Property


	Public Shared Property PPSLiveUpdateLastRun() As Date
		Get
			Dim dD As Date
			Dim tmpS As String = MSettingsManager.Instance().GetSetting("PPS", "PPS2CB", "PPSLiveUpdateLastRun", "")
			' The value is stored as an OLE Automation date number, whose integer part counts days
			' and whose fraction is the time of day, so .5 is noon. Empty or non-numeric text
			' leaves dD at Date's default value.
			If IsNumeric(tmpS) Then dD = Date.FromOADate(CDbl(tmpS))
			Return dD
		End Get
		Set(value As Date)
			' ToOADate produces the number that the getter converts back with Date.FromOADate.
			MSettingsManager.Instance().SaveSetting("PPS", "PPS2CB", "PPSLiveUpdateLastRun", value.ToOADate)
		End Set
	End Property

#Region "other programs utilities"
	Public Shared ReadOnly Property GetPPSExeFileName() As String
		Get
			Dim exeName As String = "PPS.EXE"
			' Same version rule as PPSExecutable: "PPS6.EXE" only when PPSVersion32Bit is exactly
			' "NO".
			If PPSSettings.PPSVersion32Bit = "NO" Then
				exeName = "PPS6.EXE"
			End If
			Return exeName
		End Get
	End Property

	Public Shared ReadOnly Property GetPPSPriceCalcFileName() As String
		Get
			Return "PPSPRICE.EXE"
		End Get
	End Property

	Public Shared ReadOnly Property GetPPSPriceCalcCommandLine(ByVal user As IUser) As String
		Get
			Dim cmdLine As String = ""
			' For the pre-PPS8 settings type this keyword is the final result; when
			' PPSVersion32Bit is "NO" it stays "".
			If PPSSettings.PPSVersion32Bit <> "NO" Then
				cmdLine = "PPSPRICE"
			End If

			' For every legacy type other than PrePPS8 the keyword is replaced by the path of a
			' freshly written ini file followed by ";SILENT".
			If MSettingsManager.Instance().GetSettingsLegacyType() <> SettingsLegacyTypes.PrePPS8 Then
				' A Nothing user falls back to the current user before the ini file is built.
				If user Is Nothing Then user = GetCurrentUser()
				Dim ini As New PPSPriceCalcIniFile(user)
				' Save returns the path of the written file; the existence check below turns a
				' failed write into FileNotFoundException instead of launching the program with a
				' missing file.
				cmdLine = ini.Save(False, False)
				If Not File.Exists(cmdLine) Then
					Throw New IO.FileNotFoundException(String.Format("Error creating ini-file. The file {0} does not exist.", cmdLine), cmdLine)
				End If
				cmdLine &= ";SILENT"
			End If
			Return cmdLine
		End Get
	End Property

	Public Shared ReadOnly Property GetPPSAcftEditorFileName() As String
		Get
			' "PPSACFT.exe" only when PPSVersion32Bit is exactly "NO"; otherwise the aircraft
			' editor runs through "PPS.EXE".
			Dim exeName As String = "PPS.EXE"
			If PPSSettings.PPSVersion32Bit = "NO" Then
				exeName = "PPSACFT.exe"
			End If
			Return exeName
		End Get
	End Property

	Public Shared ReadOnly Property GetPPSAcftStandAloneEditorFileName() As String
		Get
			Return "PPSACFT.EXE"
		End Get
	End Property

	Public Shared ReadOnly Property GetPdfUtilitiesrFileName() As String
		Get
			Return "PDFUTILITIES.EXE"
		End Get
	End Property

	Public Shared ReadOnly Property GetPPSAcftEditorCommandLine(ByVal user As IUser) As String
		Get
			Dim cmdLine As String = ""

			' The user is resolved first because the 32-bit branch below needs
			' user.CurrentAccount.
			If user Is Nothing Then user = GetCurrentUser()

			If PPSSettings.PPSVersion32Bit <> "NO" Then
				' Produces, for an assets folder A, the text "PPSSLAVEACFT A\ SILENT". It is kept
				' only for the PrePPS8 legacy type, because the next block overwrites it
				' otherwise.
				cmdLine = String.Format("PPSSLAVEACFT {0}\ SILENT", AssetsDir(user.CurrentAccount))
			End If

			' As in the price-calculation command line, newer settings types pass the ini file
			' path with ";SILENT".
			If MSettingsManager.Instance().GetSettingsLegacyType() <> SettingsLegacyTypes.PrePPS8 Then
				cmdLine = New PPSAcftIniFile(user).Save(False, True)
				If Not File.Exists(cmdLine) Then
					Throw New IO.FileNotFoundException(String.Format("Error creating ini-file. The file {0} does not exist.", cmdLine), cmdLine)
				End If
				cmdLine &= ";SILENT"
			End If
			Return cmdLine
		End Get
	End Property

	Public Shared ReadOnly Property GetPPSAcftStandAloneEditorCommandLine(ByVal user As IUser, ByVal acft As String) As String
		Get
			Dim cmdLine As String = ""

			If user Is Nothing Then user = GetCurrentUser()

			' No keyword is set first, so for the PrePPS8 legacy type the result is "".
			If MSettingsManager.Instance().GetSettingsLegacyType() <> SettingsLegacyTypes.PrePPS8 Then
				Dim ini As New PPSAcftStandAloneIniFile(user, acft)
				' Unlike the other editors, no ";SILENT" suffix is added to the ini path.
				cmdLine = ini.Save(True, False)
				If Not File.Exists(cmdLine) Then
					Throw New IO.FileNotFoundException(String.Format("Error creating ini-file. The file {0} does not exist.", cmdLine), cmdLine)
				End If
			End If
			Return cmdLine
		End Get
	End Property

	Public Shared ReadOnly Property GetPPSMiscFileName() As String
		Get
			Dim exeName As String = "PPSMISC.EXE"
			If PPSSettings.PPSVersion32Bit = "NO" Then
				exeName = "PPSMENU.EXE"
			End If
			Return exeName
		End Get
	End Property

	Public Shared ReadOnly Property GetPPSMiscCommandLine(ByVal user As IUser) As String
		Get
			' The pre-PPS8 keyword is "ppsmisc", or "misc" when PPSVersion32Bit is exactly "NO".
			Dim cmdLine As String = "ppsmisc"

			If PPSSettings.PPSVersion32Bit = "NO" Then
				cmdLine = "misc"
			End If

			If MSettingsManager.Instance().GetSettingsLegacyType() <> SettingsLegacyTypes.PrePPS8 Then
				' The user argument is passed as given; unlike the other command-line getters,
				' Nothing is not replaced by the current user here.
				Dim ini As New PPSMiscIniFile(user)
				cmdLine = ini.Save(False, True)
				If Not File.Exists(cmdLine) Then
					Throw New IO.FileNotFoundException(String.Format("Error creating ini-file. The file {0} does not exist.", cmdLine), cmdLine)
				End If
				cmdLine &= ";SILENT"
			End If
			Return cmdLine
		End Get
	End Property


	Public Shared ReadOnly Property GetPPSSetupPriceCalcCommandLine() As String
		Get
			Dim cmdLine As String = "ppsprset"
			' Always builds the ini file for the current user, and the returned path carries no
			' ";SILENT" suffix.
			If MSettingsManager.Instance().GetSettingsLegacyType() <> SettingsLegacyTypes.PrePPS8 Then
				Dim ini As PPSPrSetIniFile = New PPSPrSetIniFile(GetCurrentUser)
				cmdLine = ini.Save(False, True)

				If Not File.Exists(cmdLine) Then
					Throw New IO.FileNotFoundException(String.Format("Error creating ini-file. The file {0} does not exist.", cmdLine), cmdLine)
				End If
			End If
			Return cmdLine
		End Get
	End Property

	Public Shared ReadOnly Property GetPPSFlightLogEditorFileName() As String
		Get
			Return "PCLEdit.EXE"
		End Get
	End Property

	Public Shared ReadOnly Property GetPPSDataExeFileName() As String
		Get
			Return "PPSData.EXE"
		End Get
	End Property

	Public Shared ReadOnly Property GetPPSANCExeFileName() As String
		Get
			Return "PPSANC.EXE"
		End Get
	End Property

	Public Shared ReadOnly Property XceedLicenceKey As String
		Get
			Return "YOUR-XCEED-LICENSE-KEY"
		End Get
	End Property
#End Region

	Public Shared Sub SetPPSExecutable()
		Try
			' Picks the executable name by the same 32-bit rule, joins it to PPSDOSProgramPath and
			' stores it through the overload, so the path is saved only if the file exists.
			Dim PPSFile As String = GetPPSExeFileName
			SetPPSExecutable(Path.Combine(MFileLocationsManager.Instance().PPSDOSProgramPath, PPSFile))
		Catch

		End Try
	End Sub

	Public Shared Sub SetPPSExecutable(ByVal PPSFile As String)
		Try
			' Assigns through the PPSExecutable setter, which resolves folders, checks existence
			' and writes the directory text; any exception is swallowed.
			PPSExecutable = PPSFile
		Catch

		End Try
	End Sub

	Private Shared Sub WritePPSDir_TXT(ByVal PPSDir As String)
		Try
			' Failures while writing the directory text are swallowed, so a successful save of the
			' executable path is never undone by this step.
			MFileLocationsManager.Instance.WritePPSDir_Txt(PPSDir)
		Catch

		End Try
	End Sub
End Class
