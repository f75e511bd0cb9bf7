' Declares the contract callers use to get PPS directory and file paths instead of building them.
' Most members return a path or a file name: shared and ProgramData folders, executables, logs,
' and temporary or exchange files. Several take an IAccount, some of them optionally, so one
' implementation can serve more than one account. A few Subs change the file system: they write or
' save the PPS path, create directories, save live-update items and delete temporary result files.
Imports ASInterfaces.UserInterfaces

''' <summary>
''' This interface is used by an object for retrieving file locations.
''' </summary>
''' <remarks></remarks>
Public Interface IFileLocationsAdapter

    ''' <summary>
    ''' Read-only in this contract, so callers can't change the shared base directory through it.
    ''' </summary>
    ReadOnly Property PPSShareDirBase() As String

#Region "Get and save PPS-dir (from ProgramData)"
    ''' <summary>
    ''' SaveDOSPPSPath and GetDOSPPSPath form a store-and-read pair for the DOS PPS path.
    ''' </summary>
    Sub WritePPSDir_Txt(ByVal PPSPath As String)
    Sub SaveDOSPPSPath(ByVal PPSPath As String)
    Function GetDOSPPSPath() As String
    Function GetPPSProgramFiles() As String
    Sub CreatePPSDirectories()
    Sub CheckCreatePPSTempDir()
#End Region

    ''' <summary>
    ''' Keyed by a flight's unique GUID rather than by an account.
    ''' </summary>
    Function EROPSCommDir(ByVal UniqueFlightId As System.Guid) As String

    ''' <summary>
    ''' AssetsDir and CompanyDataDir let callers omit the account; what a Nothing account resolves
    ''' to is left to the implementation.
    ''' </summary>
    Property AssetsDir(Optional ByVal Account As IAccount = Nothing) As String
    ''' <summary>
    ''' Unlike AssetsDir, PPSDir requires an account argument.
    ''' </summary>
    Property PPSDir(ByVal Account As IAccount) As String

    Property CompanyDataDir(Optional ByVal Account As IAccount = Nothing) As String
    Function CompanyGISDir(Optional ByVal Account As IAccount = Nothing) As String
    Function CompanyConfigurationDir(Optional ByVal Account As IAccount = Nothing) As String

    Function DefaultDOC2CBDir() As String
    Function PPSDOSProgramPath() As String

    Function PPSPriceCalcProgramPath() As String

    Function PPSTempDir() As String
    Function PPS2PDFTempDir() As String
    Function FastRoutingExeFilePath() As String
    Function GroupUploadExeFilePath() As String
    Function PPS32TrayExeFilePath() As String
    Function PPSControlPanelSettingsExeFilePath() As String
    Function StoredRouteEditorExeFilePath() As String
    Function UploadScheduleFlightsExeFilePath() As String
    Function GetPPS8ProgramExeFilePath() As String
    Function GetPPS8WizardExeFilePath() As String

    Function PPSLogFilePath() As String
    Function TrayLogXMLFilePath() As String

    Function PPSClientXMLFilePath() As String
    Function UserCodeXMLFilePath(ByVal Account As IAccount) As String
    Function UserCodeCO6FilePath(ByVal Account As IAccount) As String

    ''' <summary>
    ''' GetCSVFilePath resolves the file name for a given user, while GetCSCFilePath takes only the
    ''' file name.
    ''' </summary>
    Function GetCSVFilePath(ByVal User As IUser, ByVal CSVFileName As String) As String
    Function GetCSCFilePath(ByVal CSVFileName As String) As String

    Function DebugTxtFilePath() As String

    Function GroupSrvFilePath() As String
    Function GroupClnFilePath() As String
    Function SpecialUploadZipFilePath() As String
    Function DownloadNowFilePath() As String
    Function EmailTxtFilePath() As String
    Function LiveUpdateDownloadDir() As String
    Sub SaveLiveupdateUpdateItems(ByVal UpdateItems As String)

    Function FastroutingResultFileName() As String
    Function PriceCalcFileName() As String
    Function CSVCSVFileName() As String
    Function EROPSAltTxtFileName() As String
    Function EROPSAltIniFileName() As String
    Function OFCInFileName() As String
    Function OFCOutFileName() As String

#Region "----- Files from ProgramData folder for FastGen----"

    Function ProgramDataGISDir() As String
    Function ProgramDataDir() As String
    Function ProgramDataConfigurationDir() As String
    Function ProgramDataSignaturesDir() As String
    Function ProgramDataLogoDir() As String
    Function TempFlightlogsDir() As String
    Function FlightlogsUploadDir() As String
#End Region

#Region "----- Files from Share folder for FastGen----"

    Function Homepath() As String
    Function TempCommunicationsFolder() As String

    Function MetDir() As String
    Function WXDir() As String
#End Region

#Region "Delete temporary 'results'"
    ''' <summary>
    ''' Delete counterparts of the FastroutingResult, PriceCalc and OFC in/out file-name members
    ''' above.
    ''' </summary>
    Sub DeleteFastroutingResultFile()
    Sub DeletePriceCalcFile()
    Sub DeleteOFCInOutFiles()
#End Region

#Region "----- Log files locations.-----"

    Function PPSTrayLogDir() As String

#End Region
End Interface
