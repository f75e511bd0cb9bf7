Imports ASInterfaces.UserInterfaces
Imports System.IO

''' <summary>
''' Class that is a Singleton, and is responsible for providing consumers with access to various filesystem locations, 
''' that are not necessarily related to the CurrentAccount.
''' </summary>
Public Class MFileLocationsManager
#Region "Singleton members"
    ''' <summary>
    ''' Stays Nothing until the first call to Instance, and is only assigned inside the lock, so
    ''' one instance is ever built.
    ''' </summary>
    Private Shared m_Instance As MFileLocationsManager
    Private Shared InstanceLock As New Object
    ''' <summary>
    ''' Private, so Instance is the only way to get an object. The adapter is built once here
    ''' and shared by every caller in the process, including values stored through the AssetsDir
    ''' and CompanyDataDir setters.
    ''' </summary>
    Private Sub New()
        m_Adapter = GetFileLocationsAdapter()
    End Sub
    Public Shared Function Instance() As MFileLocationsManager
        ' The lock is taken on every call, not only the first, so concurrent callers wait on
        ' each other briefly even after the instance exists.
        SyncLock InstanceLock
            If (m_Instance Is Nothing) Then
                m_Instance = New MFileLocationsManager
            End If
            Return m_Instance
        End SyncLock
    End Function
#End Region

    ''' <summary>
    ''' Every member below except ProgramFilesDir, GetPPSProgramFiles-independent constants and
    ''' the four CSV name functions forwards to this adapter, so the adapter decides the actual
    ''' paths.
    ''' </summary>
    Private m_Adapter As IFileLocationsAdapter

    Public Function DefaultDOC2CBDir() As String
        Return m_Adapter.DefaultDOC2CBDir()
    End Function

    Public Function PPSTempDir() As String
        Return m_Adapter.PPSTempDir()
    End Function

    Public Function PPS2PDFTempDir() As String
        Return m_Adapter.PPS2PDFTempDir()
    End Function

    Public Function Homepath() As String
        Return m_Adapter.Homepath()
    End Function

    Public Function TempCommunicationsFolder() As String
        Return m_Adapter.TempCommunicationsFolder()
    End Function

    Public Function MetDir() As String
        Return m_Adapter.MetDir()
    End Function

    Public Function WXDir() As String
        Return m_Adapter.WXDir()
    End Function

    Public Function CompanyGISDir(ByVal Account As IAccount) As String
        Return m_Adapter.CompanyGISDir(Account)
    End Function

    Public Function ProgramDataGISDir() As String
        Return m_Adapter.ProgramDataGISDir()
    End Function

    Public Function ProgramDataConfigurationDir() As String
        Return m_Adapter.ProgramDataConfigurationDir()
    End Function

    Public Function ProgramDataSignaturesDir() As String
        Return m_Adapter.ProgramDataSignaturesDir()
    End Function

    Public Function ProgramDataLogoDir() As String
        Return m_Adapter.ProgramDataLogoDir()
    End Function

    Public Function ProgramDataDir() As String
        Return m_Adapter.ProgramDataDir()
    End Function

    Public Function CompanyConfigurationDir(ByVal Account As IAccount) As String
        Return m_Adapter.CompanyConfigurationDir(Account)
    End Function

    Public Function PPSTrayLogDir() As String
        Return m_Adapter.PPSTrayLogDir()
    End Function

    Public Function LiveUpdateDownloadDir() As String
        Return m_Adapter.LiveUpdateDownloadDir()
    End Function

    ''' <summary>
    ''' UniqueFlightId is passed through unchanged; how it shapes the folder is up to the
    ''' adapter.
    ''' </summary>
    Public Function EROPSCommDir(ByVal UniqueFlightId As Guid) As String
        Return m_Adapter.EROPSCommDir(UniqueFlightId)
    End Function

    Public ReadOnly Property PPSShareDirBase() As String
        Get
            Return m_Adapter.PPSShareDirBase
        End Get
    End Property

    ''' <summary>
    ''' Account is optional and reaches the adapter as Nothing when omitted; what Nothing
    ''' selects is decided by the adapter.
    ''' </summary>
    Public Property AssetsDir(Optional ByVal Account As IAccount = Nothing) As String
        Get
            Return m_Adapter.AssetsDir(Account)
        End Get
        Set(ByVal value As String)
            m_Adapter.AssetsDir(Account) = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the directory where company specific data is stored.  I suggest Using the CompanyDataDir property, so which path to use can be more 
    ''' intelligently done, ie User's Homepath or Program Files?
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CompanyDataDir(Optional ByVal Account As IAccount = Nothing) As String
        Get
            ' Account may be Nothing here as well and is passed through unchanged.
            Return m_Adapter.CompanyDataDir(Account)
        End Get
        Set(ByVal value As String)
            m_Adapter.CompanyDataDir(Account) = value
        End Set
    End Property

    Public Function ProgramFilesDir() As String
        ' Read from Windows, not from the adapter. In a 32-bit process on 64-bit Windows this
        ' is the x86 Program Files folder. FullName gives the absolute form of the path.
        Dim Dir As New System.IO.DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles))
        Return Dir.FullName
    End Function

    Public Function TempFlightlogsDir() As String
        Return m_Adapter.TempFlightlogsDir
    End Function

    Public Function FlightlogsUploadDir() As String
        Return m_Adapter.FlightlogsUploadDir
    End Function

    ''' <summary>
    ''' CSVCSVFileName, TempFlightlogsDir and FlightlogsUploadDir are called without
    ''' parentheses, but they are still adapter calls evaluated on each use.
    ''' </summary>
    Public Function CSVCSVFileName() As String
        Return m_Adapter.CSVCSVFileName
    End Function

    Public Function EROPSAltTxtFileName() As String
        Return m_Adapter.EROPSAltTxtFileName
    End Function

    Public Function EROPSAltIniFileName() As String
        Return m_Adapter.EROPSAltIniFileName
    End Function

    Public Function GetCSVFilePath(ByVal User As IUser, ByVal CSVFileName As String) As String
        Return m_Adapter.GetCSVFilePath(User, CSVFileName)
    End Function

    Public Function GetCSCFilePath(ByVal CSVFileName As String) As String
        Return m_Adapter.GetCSCFilePath(CSVFileName)
    End Function

    Public Sub CreatePPSDirectories()
        m_Adapter.CreatePPSDirectories()
    End Sub

    Public Sub CheckCreatePPSTempDir()
        m_Adapter.CheckCreatePPSTempDir()
    End Sub

    Public Sub SaveLiveupdateUpdateItems(ByVal UpdateItems As String)
        m_Adapter.SaveLiveupdateUpdateItems(UpdateItems)
    End Sub

    ''' <summary>
    ''' Returns PPS-Win\PPSDos.exe file path.  
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>PPS-Win\PPSDos.exe file path</returns>
    ''' <remarks></remarks>
    Public Function PPSDOSProgramPath() As String
        ' Any adapter error is rethrown as a plain Exception whose message is the original's
        ' full ToString text, including its type and stack. The original is not kept as
        ' InnerException and its type is lost, so callers can only catch Exception. The same
        ' wrapping is repeated in the other Try blocks of this class.
        Try
            Return m_Adapter.PPSDOSProgramPath()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Returns PPS-Win\PPSprice.exe file path.  
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>PPS-Win\PPSprice.exe file path</returns>
    ''' <remarks></remarks>
    Public Function PPSPriceCalcProgramPath() As String
        Try
            Return m_Adapter.PPSPriceCalcProgramPath()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Returns Program Files\Jeppesen\bin\StoredRouteEditor.exe file path.  
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>Program Files\Jeppesen\bin\StoredRouteEditor.exe file path</returns>
    ''' <remarks></remarks>
    Public Function StoredRouteEditorExeFilePath() As String
        Try
            Return m_Adapter.StoredRouteEditorExeFilePath()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Returns Program Files\Jeppesen\bin\ControlPanelSettings.exe file path.  
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>Program Files\Jeppesen\bin\ControlPanelSettings.exe file path</returns>
    ''' <remarks></remarks>
    Public Function PPSControlPanelSettingsExeFilePath() As String
        Try
            Return m_Adapter.PPSControlPanelSettingsExeFilePath()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Returns Program Files\Jeppesen\bin\GroupUpload.exe file path.  
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>Program Files\Jeppesen\bin\GroupUpload.exe file path</returns>
    ''' <remarks></remarks>
    Public Function GroupUploadExeFilePath() As String
        Try
            Return m_Adapter.GroupUploadExeFilePath()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Returns PPS8Data\Flightplanning\PPSProgramFiles\Flightplanning\PPS8.exe file path.  
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>PPS8Data\Flightplanning\PPSProgramFiles\Flightplanning\PPS8.exe file path</returns>
    ''' <remarks></remarks>
    Public Function GetPPS8ProgramExeFilePath() As String
        Try
            Return m_Adapter.GetPPS8ProgramExeFilePath()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Forwards to the same adapter call as GetPPS8ProgramExeFilePath, so both return the same
    ''' value.
    ''' </summary>
    Public Function GetProgramFilesPath() As String
        Try
            Return m_Adapter.GetPPS8ProgramExeFilePath()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Returns PPS8Data\Flightplanning\PPSProgramFiles\Flightplanning\PPS8Wizard.exe file path.  
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>PPS8Data\Flightplanning\PPSProgramFiles\Flightplanning\PPS8Wizard.exe file path</returns>
    ''' <remarks></remarks>
    Public Function GetPPS8WizardExeFilePath() As String
        Try
            Return m_Adapter.GetPPS8WizardExeFilePath()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Returns PPS-Win\PPSWin.log file path.
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>PPS-Win\PPSWin.log file path</returns>
    ''' <remarks></remarks>
    Public Function PPSLogFilePath() As String
        Try
            Return m_Adapter.PPSLogFilePath()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Returns PPS-Win\TrayLog.xml file path.  
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>PPS-Win\TrayLog.xml file path</returns>
    ''' <remarks></remarks>
    Public Function TrayLogXMLFilePath() As String
        Try
            Return m_Adapter.TrayLogXMLFilePath()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Returns PPS-Win\PPSClient.xml file path.  
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>PPS-Win\PPSClient.xml file path</returns>
    ''' <remarks></remarks>
    Public Function PPSClientXMLFilePath() As String
        Try
            Return m_Adapter.PPSClientXMLFilePath()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Returns PPS-Win\Debug.txt file path.  
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>PPS-Win\Debug.txt file path</returns>
    ''' <remarks></remarks>
    Public Function DebugTxtFilePath() As String
        Try
            Return m_Adapter.DebugTxtFilePath()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Returns %INI_DIR%\GROUP.CLN file path.  
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>%INI_DIR%\GROUP.CLN file path</returns>
    ''' <remarks></remarks>
    Public Function GroupClnFilePath() As String
        ' No Try here, so adapter exceptions reach the caller with their original type, unlike
        ' the wrapped path functions. The same holds for the other unwrapped members below.
        Return m_Adapter.GroupClnFilePath()
    End Function

    ''' <summary>
    ''' Returns %INI_DIR%\GROUP.SRV file path.  
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>%INI_DIR%\GROUP.SRV file path</returns>
    ''' <remarks></remarks>
    Public Function GroupSrvFilePath() As String
        Return m_Adapter.GroupSrvFilePath()
    End Function


    ''' <summary>
    ''' Returns %INI_DIR%\SPECIAL_UPLOAD.ZIP file path.  
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>%INI_DIR%\SPECIAL_UPLOAD.ZIP file path</returns>
    ''' <remarks></remarks>
    Public Function SpecialUploadZipFilePath() As String
        Return m_Adapter.SpecialUploadZipFilePath()
    End Function

    ''' <summary>
    ''' Returns PPS-Win\DOWNLOAD_NOW file path.  
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>PPS-Win\DOWNLOAD_NOW file path</returns>
    ''' <remarks></remarks>
    Public Function DownloadNowFilePath() As String
        Return m_Adapter.DownloadNowFilePath()
    End Function

    ''' <summary>
    ''' Returns current user's usercode.xml file path.  
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>Current user's usercode.xml file path</returns>
    ''' <remarks></remarks>
    Public Function UserCodeXMLFilePath(ByVal Account As ASInterfaces.UserInterfaces.IAccount) As String
        Return m_Adapter.UserCodeXMLFilePath(Account)
    End Function

    ''' <summary>
    ''' Returns current user's usercode.co6 file path.  
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>Current user's usercode.co6 file path</returns>
    ''' <remarks></remarks>
    Public Function UserCodeCO6FilePath(ByVal Account As ASInterfaces.UserInterfaces.IAccount) As String
        Return m_Adapter.UserCodeCO6FilePath(Account)
    End Function

    ''' <summary>
    ''' Returns PPS-Win\Email.txt file path.  
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>PPS-Win\Email.txt file path</returns>
    ''' <remarks></remarks>
    Public Function EmailTxtFilePath() As String
        Return m_Adapter.EmailTxtFilePath()
    End Function

    ''' <summary>
    ''' Returns PPS-Win\routing.exe file path.  
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>PPS-Win\routing.exe file path</returns>
    ''' <remarks></remarks>
    Public Function FastRoutingExeFilePath() As String
        Try
            Return m_Adapter.FastRoutingExeFilePath()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function


    ''' <summary>
    ''' Returns OUTALTN.TXT file name.  
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>OUTALTN.TXT file name</returns>
    ''' <remarks></remarks>
    Public Function FastroutingResultFileName() As String
        Return m_Adapter.FastroutingResultFileName()
    End Function

    ''' <summary>
    ''' Returns PPSCALC.TXT file name.  
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>PPSCALC.TXT file name</returns>
    ''' <remarks></remarks>
    Public Function PriceCalcFileName() As String
        Return m_Adapter.PriceCalcFileName()
    End Function

    ''' <summary>
    ''' Returns OFCINFO.DAT file name.  
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>OFCINFO.DAT file name</returns>
    ''' <remarks></remarks>
    Public Function OFCInFileName() As String
        Return m_Adapter.OFCInFileName()
    End Function

    ''' <summary>
    ''' Returns PPSOFC.DAT file name.  
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>PPSOFC.DAT file name</returns>
    ''' <remarks></remarks>
    Public Function OFCOutFileName() As String
        Return m_Adapter.OFCOutFileName()
    End Function

    ''' <summary>
    ''' Deletes OUTALTN.TXT file.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DeleteFastroutingResultFile()
        ' Deletion is left to the adapter; these Subs report nothing back to the caller.
        m_Adapter.DeleteFastroutingResultFile()
    End Sub

    ''' <summary>
    ''' Deletes PPSCALC.TXT file.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DeletePriceCalcFile()
        m_Adapter.DeletePriceCalcFile()
    End Sub

    ''' <summary>
    ''' Deletes OFCINFO.DAT and PPSOFC.DAT files.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DeleteOFCInOutFiles()
        m_Adapter.DeleteOFCInOutFiles()
    End Sub

    ''' <summary>
    ''' Returns SIDSTARAvlb.csv file name.  
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>SIDSTARAvlb.csv file name</returns>
    ''' <remarks></remarks>
    Public Function SIDSTARAvlbFileName() As String
        ' A constant, not an adapter lookup, so it is the same whichever adapter is in use.
        ' The same holds for the three file names below.
        Return "SIDSTARAvlb.csv"
    End Function

    ''' <summary>
    ''' Returns StdViaNotVia.csv file name.  
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>StdViaNotVia.csv file name</returns>
    ''' <remarks></remarks>
    Public Function StdViaNotViaFileName() As String
        Return "StdViaNotVia.csv"
    End Function

    ''' <summary>
    ''' Returns UserNav.csv file name.  
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>UserNav.csv file name</returns>
    ''' <remarks></remarks>
    Public Function UserNavFileName() As String
        Return "UserNav.csv"
    End Function

    ''' <summary>
    ''' Returns UserApt.csv file name.  
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>UserApt.csv file name</returns>
    ''' <remarks></remarks>
    Public Function UserAptFileName() As String
        Return "UserApt.csv"
    End Function

    ''' <summary>
    ''' Function returns Win Dos left part of "Dos Path".
    ''' </summary>
    ''' <returns>Unmapped path.</returns>
    ''' <remarks></remarks>
    Public Function GetDOSPPSPath() As String
        Return m_Adapter.GetDOSPPSPath()
    End Function

    ''' <summary>
    ''' Function saves "Dos Path" into DOS_PPS_Path.txt file.
    ''' </summary>
    ''' <param name="PPSPath"></param>
    ''' <remarks></remarks>
    Public Sub SaveDOSPPSPath(ByVal PPSPath As String)
        ' PPSPath is passed through unchanged; GetDOSPPSPath returns what the adapter reads
        ' back.
        m_Adapter.SaveDOSPPSPath(PPSPath)
    End Sub

    ''' <summary>
    ''' Returns %HOMEPATH%\%PROGRAM_FILES_DIR% folder witch contains PPS8 and several programs. This folder is located in %HOMEPATH%.   
    ''' Throws exception in case of error.
    ''' </summary>
    ''' <returns>%HOME_PATH%\%PROGRAM_FILES_DIR% path</returns>
    ''' <remarks></remarks>
    Public Function GetPPSProgramFiles() As String
        ' Callers append to this value without a separator, for example the PdfProgram entry
        ' in PPSIniFileBase. That path is only well formed when this value ends with a
        ' backslash.
        Return m_Adapter.GetPPSProgramFiles()
    End Function

    ''' <summary>
    ''' Function writes "PPS_Dir.txt" file inside template container.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub WritePPSDir_Txt(ByVal PPSPath As String)
        m_Adapter.WritePPSDir_Txt(PPSPath)
    End Sub

    ''' <summary>
    ''' Returns the PPS Program files directory
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public Property PPSDir(ByVal Account As IAccount) As String
        Set(ByVal value As String)
            ' PPSDir is the class's default property, so Instance()(account) reads or writes
            ' it directly.
            m_Adapter.PPSDir(Account) = value
        End Set
        Get
            Return m_Adapter.PPSDir(Account)
        End Get
    End Property

    Private Function GetFileLocationsAdapter() As IFileLocationsAdapter
        ' This is the only place that picks the adapter, so every forwarder in this class
        ' depends on this choice.
        Return New PPS8FileLocationsAdapter()
    End Function
End Class
