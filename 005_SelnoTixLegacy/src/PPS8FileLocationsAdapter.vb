' Answers path questions for the rest of the program by mapping each requested location onto the
' settings object's program-data, shared-data, local-profile and temp-communication directories.
' Most members read the settings captured once in the constructor, while the share base, assets
' and company data lookups fetch the settings again on each call. Assets and company data fall
' back to the current account when none is given, and the tray log and flight log paths use the
' current user's account. GetCSVFilePath ties the pieces together: it resolves a CSV name through
' a list file and creates the CSV from its .csc definition when it is absent.
Imports System.IO
Imports ASInterfaces.UserInterfaces
Imports SelnoTix.Utility.ASErrorHandling
Imports SelnoTix.Utility.ASIoUtility
Imports SelnoTix.Domain.ASInterfaces.SettingsInterfaces
Imports SelnoTix.Domain.ASInterfaces.SharedComponents.SettingsInterfaces
Imports SelnoTix.Domain.ASInterfaces.SharedComponents.ApplicationInterfaces

Public Class PPS8FileLocationsAdapter
    Implements IFileLocationsAdapter

    Public ReadOnly Property PPSShareDirBase As String Implements IFileLocationsAdapter.PPSShareDirBase
        Get
            Return GetPPSShareDirBase()
        End Get
    End Property

    ''' <summary>
    ''' Fetches the settings through the application instance on each call instead of using
    ''' m_Settings.
    ''' </summary>
    Private Function GetPPSShareDirBase() As String
        Dim ASPath As ASDirectory = EApplicationAccessor.ApplicationInstance.GenericManagerRepository.ApplicationSettings.SharedDataPath
        Return ASPath.Path
    End Function
    ''' <summary>
    ''' Settings taken once from the generic application instance when the object is built; most
    ''' lookups below go through it.
    ''' </summary>
    Private m_Settings As Domain.ASInterfaces.SettingsInterfaces.IDomainSettings
    ''' <summary>
    ''' Used by GetCSVFilePath and its list lookup to trace CSV creation and lookup failures.
    ''' </summary>
    Private logger As ASLog

    Public Sub New()
        logger = ASLogManager.Instance.GetLogger(GetType(PPS8FileLocationsAdapter))
        m_Settings = EApplicationAccessor.GenericInstance.ApplicationSettings
    End Sub

    ' In PPS6, directories could differ depending on active account (Admin, 2, 3, ... 10, etc.)
    '  In PPS7 and PPS8 it will be just the local user data directory (same directory as what 
    '  the Control Panel writes usercode.xml to).
    ' String account is either Default, Second, Third, Fourth, Fifth, 
    '   Sixth, Seventh, Eighth (should be used as the default when user code is not there), Ninth, or Tenth
    Public Property PPSDir(account As IAccount) As String Implements IFileLocationsAdapter.PPSDir
        Get
            ' The account selects which user-codes folder of the local profile is returned.
            Return m_Settings.GetLocalProfileDataDir(PPSDataType.UserCodes, account).Path
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property

    Public Property AssetsDir(Optional Account As IAccount = Nothing) As String Implements IFileLocationsAdapter.AssetsDir
        Get
            Return GetAssetsDir(Account)
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property

    ''' <summary>
    ''' A Nothing account is replaced by the current account from the settings manager, so callers
    ''' may omit it.
    ''' </summary>
    Private Function GetAssetsDir(Optional Account As IAccount = Nothing) As String
        If (Account Is Nothing) Then
            Account = MSettingsManager.Instance().GetCurrentAccount()
        End If
        Dim GenericManagerRepo = EApplicationAccessor.ApplicationInstance.GenericManagerRepository
        Dim SettingsManager = GenericManagerRepo.ApplicationSettings
        Return SettingsManager.GetSharedDataDir(PPSDataType.Assets, Account).Path
    End Function

    Public Property CompanyDataDir(Optional Account As IAccount = Nothing) As String Implements IFileLocationsAdapter.CompanyDataDir
        Get
            Return GetCompanyDataDir(Account)
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property

    ''' <summary>
    ''' Same fallback as GetAssetsDir, but resolves the shared SelnoTixDirs folder instead of the
    ''' assets folder.
    ''' </summary>
    Private Function GetCompanyDataDir(Optional Account As IAccount = Nothing) As String
        If (Account Is Nothing) Then
            Account = MSettingsManager.Instance().GetCurrentAccount()
        End If
        Dim GenericManagerRepo = EApplicationAccessor.ApplicationInstance.GenericManagerRepository
        Dim SettingsManager = GenericManagerRepo.ApplicationSettings
        Return SettingsManager.GetSharedDataDir(PPSDataType.SelnoTixDirs, Account).Path
    End Function

    ''' <summary>
    ''' Maps an account name to its number, ignoring case: "Default" or an empty string gives 1,
    ''' "seventh" gives 7, and any other name throws NotSupportedException.
    ''' </summary>
    Private Function GetAccountIndex(AccountString As String) As Integer
        Select Case AccountString.ToUpper()
            Case "", "DEFAULT"
                Return 1
            Case "SECOND"
                Return 2
            Case "THIRD"
                Return 3
            Case "FOURTH"
                Return 4
            Case "FIFTH"
                Return 5
            Case "SIXTH"
                Return 6
            Case "SEVENTH"
                Return 7
            Case "EIGHTH"
                Return 8
            Case "NINTH"
                Return 9
            Case "TENTH"
                Return 10
            Case Else
                Throw New NotSupportedException("Only Account values Default, Second, Third, Fourth, Fifth, Sixth, Seventh, Eighth, Ninth and Tenth allowed")
        End Select
    End Function

    Public Function DefaultDOC2CBDir() As String Implements IFileLocationsAdapter.DefaultDOC2CBDir
        Return "C:\CBUPLOAD"
    End Function

    'same as HOMEPATH in PPS6
    Public Function PPSTempDir() As String Implements IFileLocationsAdapter.PPSTempDir
        ' PPSTempDir and Homepath both return the temp communications folder, so files written
        ' through either name end up in the same place.
        Return TempCommunicationsFolder()
    End Function


    Public Function PPS2PDFTempDir() As String Implements IFileLocationsAdapter.PPS2PDFTempDir
        ' The PDF staging folder is a fixed PPSToTrayFiles subfolder of the temp communications
        ' folder; it is not created here.
        Return System.IO.Path.Combine(TempCommunicationsFolder, "PPSToTrayFiles")
    End Function

    ' PPS8: Returns the local temp directory 
    ' PPS6: Called HOMEPATH - and it was the temp directory.
    Public Function Homepath() As String Implements IFileLocationsAdapter.Homepath
        Return TempCommunicationsFolder()
    End Function

    Public Function TempCommunicationsFolder() As String Implements IFileLocationsAdapter.TempCommunicationsFolder
        Return m_Settings.TempCommunicationsFolder.Path
    End Function

    Public Function TempFlightlogsDir() As String Implements IFileLocationsAdapter.TempFlightlogsDir
        ' Uses the current user's account to pick the local profile directory, then appends
        ' Legacy\Flightlogs.
        Return m_Settings.GetLocalProfileDataDir(m_Settings.GetCurrentUser.CurrentAccount).Path + "\Legacy\Flightlogs"
    End Function

    Public Function FlightlogsUploadDir() As String Implements IFileLocationsAdapter.FlightlogsUploadDir
        ' Comes from PPSFileSystem.GetHomepath rather than from this class's Homepath.
        Return PPSFileSystem.GetHomepath() + "\SelnoTix\PPS6\"
    End Function

    Public Function MetDir() As String Implements IFileLocationsAdapter.MetDir
        Return m_Settings.METDataPath.Path
    End Function

    Public Function WXDir() As String Implements IFileLocationsAdapter.WXDir
        Return m_Settings.WXDataPath.Path
    End Function

    Public Function PPSTrayLogDir() As String Implements IFileLocationsAdapter.PPSTrayLogDir
        ' Throws when no current user or account is set, because the log folder lives in that
        ' account's local profile.
        If (m_Settings.GetCurrentUser Is Nothing OrElse m_Settings.GetCurrentUser.CurrentAccount Is Nothing) Then
            Throw New Exception("CurrentUser or CurrentAccount not set")
        End If
        Dim localProfilePath = m_Settings.GetLocalProfileDataDir(m_Settings.GetCurrentUser.CurrentAccount)
        ' A profile directory of Nothing yields an empty string, which TrayLogXMLFilePath and
        ' DebugTxtFilePath pass on instead of building a path.
        If localProfilePath Is Nothing Then Return String.Empty
        Return localProfilePath.Path & "\Legacy\Log"
    End Function

    Public Function CompanyGISDir(Optional ByVal Account As IAccount = Nothing) As String Implements IFileLocationsAdapter.CompanyGISDir
        ' The account is passed straight through, possibly Nothing, without the current-account
        ' fallback used for assets.
        Return m_Settings.GetSharedDataDir(PPSDataType.GIS, Account).Path
    End Function

    Public Function ProgramDataDir() As String Implements IFileLocationsAdapter.ProgramDataDir
        Return m_Settings.GetProgramDataDir(PPSDataType.SelnoTixDirs).Path
    End Function

    Public Function ProgramDataConfigurationDir() As String Implements IFileLocationsAdapter.ProgramDataConfigurationDir
        Return m_Settings.GetProgramDataDir(PPSDataType.Configuration).Path
    End Function

    Public Function ProgramDataSignaturesDir() As String Implements IFileLocationsAdapter.ProgramDataSignaturesDir
        Return m_Settings.GetProgramDataDir(PPSDataType.Signatures).Path
    End Function

    Public Function ProgramDataLogoDir() As String Implements IFileLocationsAdapter.ProgramDataLogoDir
        Return m_Settings.GetProgramDataDir(PPSDataType.Logo).Path
    End Function

    Public Function ProgramDataGISDir() As String Implements IFileLocationsAdapter.ProgramDataGISDir
        Return m_Settings.GetProgramDataDir(PPSDataType.GIS).Path
    End Function

    Public Function CompanyConfigurationDir(Optional ByVal Account As IAccount = Nothing) As String Implements IFileLocationsAdapter.CompanyConfigurationDir
        Return m_Settings.GetSharedDataDir(PPSDataType.Configuration, Account).Path
    End Function

    Public Function EROPSCommDir(UniqueFlightId As Guid) As String Implements IFileLocationsAdapter.EROPSCommDir
        Dim eropsdir As String = ""
        ' Folder for EROPS alternate communication, placed under the temp communications folder.
        Dim appCommDir As New ASDirectory(m_Settings.TempCommunicationsFolder, "EROPSAlts Communication", True)
        ' Guid.Empty selects the shared communication folder itself. Any other id gets its own
        ' subfolder named by the Guid's default string form, which keeps each flight's files
        ' apart.
        If UniqueFlightId = Guid.Empty Then
            eropsdir = appCommDir.Path
        Else
            eropsdir = New ASDirectory(appCommDir, UniqueFlightId.ToString(), True).Path
        End If
        Return eropsdir
    End Function

    Public Function PPSDOSProgramPath() As String Implements IFileLocationsAdapter.PPSDOSProgramPath
        ' Both the missing-directory case and any other failure are rethrown as a plain Exception
        ' whose message is the full text of the original, so callers cannot catch
        ' FileNotFoundException here.
        Try
            Dim directoryInfo = New DirectoryInfo($"{m_Settings.ProgramFilesPath.Path}\PPS Console")
            If (directoryInfo.Exists) Then Return directoryInfo.FullName
            Throw New FileNotFoundException($"The directory: {directoryInfo.FullName} was not found", directoryInfo.FullName)
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
    End Function

    Public Function PPSPriceCalcProgramPath() As String Implements IFileLocationsAdapter.PPSPriceCalcProgramPath
        ' The price calculation program uses the same console directory, as does GetDOSPPSPath.
        Return PPSDOSProgramPath()
    End Function

    Private Function GetExeFilePath(ExeFileName As String) As String
        ' Executables are looked up in the PPS8 program files directory. An absent file raises
        ' FileNotFoundException carrying its full path, so the wrappers below return only files
        ' that exist when checked.
        Dim FileInfo As New FileInfo($"{m_Settings.GetProgramFilesDir(PPSPrograms.PPS8)}\{ExeFileName}")
        If (FileInfo.Exists()) Then Return FileInfo.FullName
        Throw New FileNotFoundException($"The file: {FileInfo.FullName} was not found", FileInfo.FullName)
    End Function

    Public Function FastRoutingExeFilePath() As String Implements IFileLocationsAdapter.FastRoutingExeFilePath
        Return GetExeFilePath("Fastrouting.exe")
    End Function

    Public Function GroupUploadExeFilePath() As String Implements IFileLocationsAdapter.GroupUploadExeFilePath
        Return GetExeFilePath("GroupUpload.exe")
    End Function

    Public Function PPS32TrayExeFilePath() As String Implements IFileLocationsAdapter.PPS32TrayExeFilePath
        Return GetExeFilePath("PPS32Tray.exe")
    End Function

    Public Function PPSControlPanelSettingsExeFilePath() As String Implements IFileLocationsAdapter.PPSControlPanelSettingsExeFilePath
        Return GetExeFilePath("PPSControlPanelSettings.exe")
    End Function

    Public Function StoredRouteEditorExeFilePath() As String Implements IFileLocationsAdapter.StoredRouteEditorExeFilePath
        Return GetExeFilePath("StoredRouteEditor.exe")
    End Function

    Public Function UploadScheduleFlightsExeFilePath() As String Implements IFileLocationsAdapter.UploadScheduleFlightsExeFilePath
        Return GetExeFilePath("UploadScheduleFlights.exe")
    End Function

    Public Function GetPPS8ProgramExeFilePath() As String Implements IFileLocationsAdapter.GetPPS8ProgramExeFilePath
        ' Unlike GetExeFilePath, this and the wizard lookup return the combined path without
        ' checking that the file exists.
        Return Path.Combine(m_Settings.GetProgramFilesDir(PPSPrograms.PPS8).Path, "FlightPlanningSystem.exe")
    End Function

    Public Function GetPPS8WizardExeFilePath() As String Implements IFileLocationsAdapter.GetPPS8WizardExeFilePath
        Return Path.Combine(EApplicationAccessor.GenericInstance.ApplicationSettings.GetProgramFilesDir(PPSPrograms.Wizards).Path, "PPS8Wizards.exe")
    End Function

    Public Function PPSLogFilePath() As String Implements IFileLocationsAdapter.PPSLogFilePath
        Throw New NotImplementedException
    End Function

    Public Function TrayLogXMLFilePath() As String Implements IFileLocationsAdapter.TrayLogXMLFilePath
        ' PPSTrayLogDir is evaluated twice here; an empty result makes the file path empty too.
        If String.IsNullOrEmpty(PPSTrayLogDir()) Then Return String.Empty
        Return Path.Combine(PPSTrayLogDir(), "PPSTrayLog.xml")
    End Function

    Public Function DebugTxtFilePath() As String Implements IFileLocationsAdapter.DebugTxtFilePath
        If String.IsNullOrEmpty(PPSTrayLogDir()) Then Return String.Empty
        Return Path.Combine(PPSTrayLogDir(), "debug.txt")
    End Function

    Public Function GetDOSPPSPath() As String Implements IFileLocationsAdapter.GetDOSPPSPath
        Return PPSDOSProgramPath()
    End Function

    Public Function GetPPSProgramFiles() As String Implements IFileLocationsAdapter.GetPPSProgramFiles
        Dim ASPath As ASPath = m_Settings.ProgramFilesPath
        Return ASPath.Path
    End Function

    Public Sub SaveDOSPPSPath(PPSPath As String) Implements IFileLocationsAdapter.SaveDOSPPSPath
        'Nothing needed in PPS8
    End Sub

    Public Function LiveUpdateDownloadDir() As String Implements IFileLocationsAdapter.LiveUpdateDownloadDir
        Throw New NotImplementedException
    End Function

    Public Function PPSClientXMLFilePath() As String Implements IFileLocationsAdapter.PPSClientXMLFilePath
        ' Calling AssetsDir without an account places ppsclient.xml in the current account's
        ' assets folder.
        Return Path.Combine(AssetsDir(), "ppsclient.xml")
    End Function

    Public Sub WritePPSDir_Txt(PPSPath As String) Implements IFileLocationsAdapter.WritePPSDir_Txt
        ' nothing needed for PPS8
    End Sub

    Public Sub CreatePPSDirectories() Implements IFileLocationsAdapter.CreatePPSDirectories
        ' Both folders come from the current account's local profile. The tray log call throws if
        ' no current user or account is set, and by then the flight log folder may already have
        ' been created.
        Dim directoryInfo = New DirectoryInfo(TempFlightlogsDir())
        If Not directoryInfo.Exists Then directoryInfo.Create()

        directoryInfo = New DirectoryInfo(PPSTrayLogDir())
        If Not directoryInfo.Exists Then directoryInfo.Create()
    End Sub

    Public Sub CheckCreatePPSTempDir() Implements IFileLocationsAdapter.CheckCreatePPSTempDir
        ' Do not need to do in PPS8 - the Homepath is the defined temp directory
    End Sub

    Public Function GroupClnFilePath() As String Implements IFileLocationsAdapter.GroupClnFilePath
        ' group.cln and group.srv both sit in the current account's assets folder.
        Return Path.Combine(AssetsDir(), "group.cln")
    End Function
    Public Function GroupSrvFilePath() As String Implements IFileLocationsAdapter.GroupSrvFilePath
        Return Path.Combine(AssetsDir(), "group.srv")
    End Function
    Public Function SpecialUploadZipFilePath() As String Implements IFileLocationsAdapter.SpecialUploadZipFilePath
        Throw New NotImplementedException("PPSTempDir not supported in PPS8")
    End Function

    Public Function DownloadNowFilePath() As String Implements IFileLocationsAdapter.DownloadNowFilePath
        Throw New NotImplementedException("PPSTempDir not supported in PPS8")
    End Function


    Public Sub SaveLiveupdateUpdateItems(UpdateItems As String) Implements IFileLocationsAdapter.SaveLiveupdateUpdateItems
        Throw New NotImplementedException("PPSTempDir not supported in PPS8")
    End Sub

    Public Sub DeleteFastroutingResultFile() Implements IFileLocationsAdapter.DeleteFastroutingResultFile
        ' File.Delete raises no error when the file is absent, so this can be called whether or
        ' not a result file exists.
        File.Delete(Path.Combine(PPSFileSystem.GetHomepath(), FastroutingResultFileName()))
    End Sub

    Public Sub DeletePriceCalcFile() Implements IFileLocationsAdapter.DeletePriceCalcFile
        ' this always worked on HOMEPATH
        File.Delete(Path.Combine(PPSFileSystem.GetHomepath(), PriceCalcFileName()))
    End Sub

    Public Sub DeleteOFCInOutFiles() Implements IFileLocationsAdapter.DeleteOFCInOutFiles
        ' Do not need to do in PPS8 - the Homepath is the defined temp directory
    End Sub

    ''' <summary>
    ''' The Fastrouting and price calculation names feed the delete methods above; the OFC names are
    ''' only returned.
    ''' </summary>
    Public Function FastroutingResultFileName() As String Implements IFileLocationsAdapter.FastroutingResultFileName
        Return "ATCOUT.PPS"
    End Function

    Public Function PriceCalcFileName() As String Implements IFileLocationsAdapter.PriceCalcFileName
        Return "PPSPRPAX.PPS"
    End Function

    Public Function OFCInFileName() As String Implements IFileLocationsAdapter.OFCInFileName
        Return "FIR.out"
    End Function

    Public Function OFCOutFileName() As String Implements IFileLocationsAdapter.OFCOutFileName
        Return "PPSANC.out"
    End Function

    Public Function UserCodeCO6FilePath(Account As IAccount) As String Implements IFileLocationsAdapter.UserCodeCO6FilePath
        ' The user-codes folder is created if missing so the caller can write the file straight
        ' away; the account picks which folder.
        Dim userDir = New DirectoryInfo(m_Settings.GetLocalProfileDataDir(PPSDataType.UserCodes, Account).Path)
        If (Not userDir.Exists()) Then userDir.Create()
        Return System.IO.Path.Combine(userDir.FullName, "UserCode.CO6")
    End Function

    Public Function UserCodeXMLFilePath(Account As IAccount) As String Implements IFileLocationsAdapter.UserCodeXMLFilePath
        Dim userDir = New DirectoryInfo(m_Settings.GetLocalProfileDataDir(PPSDataType.UserCodes, Account).Path)
        If (Not userDir.Exists()) Then userDir.Create()
        Return System.IO.Path.Combine(userDir.FullName, "USERCODE.xml")
    End Function

    Public Function EmailTxtFilePath() As String Implements IFileLocationsAdapter.EmailTxtFilePath
        ' Points into a ppstemp subfolder of the temp directory; that subfolder is not created
        ' here.
        Return Path.Combine(PPSTempDir(), "ppstemp\email.txt")
    End Function

    Public Function CSVCSVFileName() As String Implements IFileLocationsAdapter.CSVCSVFileName
        Return "PPS8CSV.CSV"
    End Function
    Public Function EROPSAltTxtFileName() As String Implements IFileLocationsAdapter.EROPSAltTxtFileName
        Return "EROPSAlt.txt"
    End Function

    Public Function EROPSAltIniFileName() As String Implements IFileLocationsAdapter.EROPSAltIniFileName
        Return "EROPSAlts.ini"
    End Function

    Public Function GetCSVFilePath(User As IUser, CSVFileName As String) As String Implements IFileLocationsAdapter.GetCSVFilePath
        Dim CSVFile As FileInfo
        ' The list file itself, PPS8CSV.CSV, is always resolved in the program data configuration
        ' directory. All other names resolve under the account's company data directory.
        If CSVFileName = CSVCSVFileName() Then
            CSVFile = New FileInfo(Path.Combine(ProgramDataConfigurationDir(), CSVFileName))
        Else
            ' A name with a separator after its first character is treated as a relative path, so
            ' "Reports/Fuel.csv" becomes "Reports\Fuel.csv" under the company data directory.
            If CSVFileName.IndexOf("/") > 0 Then CSVFileName = CSVFileName.Replace("/", "\")
            If CSVFileName.IndexOf("\") > 0 Then
                CSVFile = New FileInfo(System.IO.Path.Combine(PPS2CBSettings.CompanyDataDir(User.CurrentAccount), CSVFileName))
            Else
                ' A bare name is looked up in the list file; when the list has no match, the name
                ' is used as given.
                Dim listedName As String = GetCSVFileNameFromCSVCSV(User, CSVFileName)
                If String.IsNullOrEmpty(listedName) Then listedName = CSVFileName
                CSVFile = New FileInfo(Path.Combine(PPS2CBSettings.CompanyDataDir(User.CurrentAccount), listedName))
            End If
        End If
        ' A missing file is created holding only the header line from its .csc definition.
        ' CreateCSVFile throws if that definition is missing or malformed.
        If (Not CSVFile.Exists) Then
            'should exist, but if it doesn't, create it from the definition (if the definition doesn't exist, no big deal, it'll be created by whoever actually has it as publisher -> Air Desk)
            logger.DebugFormat("The CSV file: {0} does not exist - trying to create file", CSVFile.FullName)
            Dim csvCreator As New CSVFileCreator(CSVFile)
            csvCreator.CreateCSVFile()
            logger.DebugFormat("The CSV file: {0} has been created successfully", CSVFile.FullName)
        End If
        Return CSVFile.FullName
    End Function

    Private Function GetCSVFileNameFromCSVCSV(User As IUser, CSVFileName As String) As String
        Dim csvFilePath As String = ""
        ' Resolving the list file takes the first branch of GetCSVFilePath, so the recursion stops
        ' there. If the list file is absent, it is first created from its own .csc definition.
        Dim CSVCSVPath As String = GetCSVFilePath(User, CSVCSVFileName)
        Try
            Dim CSVCsvFile = New FileInfo(CSVCSVPath)
            If CSVCsvFile.Exists Then
                Try
                    Dim Contents As String = File.ReadAllText(CSVCsvFile.FullName)
                    Dim Reader = New StringReader(Contents)
                    Dim line = Reader.ReadLine()
                    While Not line Is Nothing
                        ' A line matches when it equals the name or contains a backslash plus the
                        ' name, both compared case-insensitively. For "fuel.csv" the line
                        ' "Reports\Fuel.csv" matches and is returned as written, folder part
                        ' included. The first match wins.
                        If line.ToLowerInvariant = CSVFileName.ToLowerInvariant Then
                            csvFilePath = line
                            Exit While
                        End If
                        If line.ToLowerInvariant.IndexOf("\" + CSVFileName.ToLowerInvariant) >= 0 Then
                            csvFilePath = line
                            Exit While
                        End If
                        line = Reader.ReadLine()
                    End While
                Catch e As Exception
                    ' Logs both the list path and the requested name, then rethrows the original
                    ' exception unchanged.
                    logger.InfoFormat("Error while trying to find CSV file name. Reading csv file names from {0}. File in question is {1}", CSVCSVPath, CSVFileName)
                    Throw
                End Try
            End If
        Catch ex As ArgumentException
            ' An ArgumentException from FileInfo on a malformed list path is wrapped in a plain
            ' Exception.
            Throw New Exception("CSV CSV file path is not in valid format!", ex)
        End Try
        Return csvFilePath

    End Function

    Public Function GetCSCFilePath(CSVFileName As String) As String Implements IFileLocationsAdapter.GetCSCFilePath
        Dim cscFilePath As String = ""
        If Not String.IsNullOrEmpty(CSVFileName) Then
            ' Returns an empty string for an empty name or one with no dot after its first
            ' character. "Fuel.csv" maps to "Fuel.csc" in the configuration directory obtained
            ' through MFileLocationsManager.
            If CSVFileName.LastIndexOf(".") > 0 Then
                cscFilePath = Path.Combine(MFileLocationsManager.Instance().ProgramDataConfigurationDir(), Path.GetFileNameWithoutExtension(CSVFileName) & ".csc")
            End If
        End If
        Return cscFilePath
    End Function
End Class
