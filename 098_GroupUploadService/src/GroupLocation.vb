' Works out where the upload service keeps its folders and files. The system, shared group,
' session-control and settings locations sit under a given root, while a working group folder and
' its log folder sit under the machine's temp path. Both constructors build these folders and
' point the shared log manager at a daily log file, so creating an instance also switches on file
' logging. Callers then read paths from the properties and list account and subfolder names under
' the root.
Option Strict On

Imports System.IO
Imports SelnoTix.Utility.ASIoUtility
Imports SelnoTix.Utility.ASErrorHandling

Public Class GroupLocation

    Private m_rootFolder As ASDirectory
    Private m_logFolder As ASDirectory
    Private m_sessionControlFolder As ASDirectory
    Private m_systemFolder As ASDirectory
    Private m_groupFolder As ASDirectory
    Private m_settingsFolder As ASDirectory
    Private m_groupOnShareFolder As ASDirectory

    Private m_logger As ASLog = ASLogManager.Instance.GetLogger(Me.GetType)
    ''' <summary>
    ''' Field initializers run before either constructor body, so the name takes the UTC date as
    ''' yyyyMMdd at construction and one instance keeps that day's file name for as long as it
    ''' lives.
    ''' </summary>
    Private m_logFileName As String = "GroupUpload_" + Now.ToUniversalTime.ToString("yyyyMMdd") + ".log"
    Private m_settingsFileName As String = "GroupSettings.xml"

    Private m_webserviceLocation As WsLocation = WsLocation.ProductionServer

    Public Sub New(ByVal rootFolder As ASDirectory)
        m_rootFolder = rootFolder
        SetFolders()
    End Sub

    ''' <summary>
    ''' Leaves the root and every folder derived from it as Nothing, so SettingsFilePath,
    ''' EditLockFilePath, GetIncludeFolders and GetAllAccountIDs fail with a null reference on an
    ''' instance built this way.
    ''' </summary>
    Public Sub New()
        SetAsTempFolder()
    End Sub

    ''' <summary>
    ''' Setting a new root does not rebuild the System, share or session-control folders, which keep
    ''' the paths derived from the earlier root.
    ''' </summary>
    Friend Property RootFolder() As ASDirectory
        Get
            Return m_rootFolder
        End Get
        Set(ByVal Value As ASDirectory)
            m_rootFolder = Value
        End Set
    End Property

    Friend ReadOnly Property AsTempFolder() As ASDirectory
        Get
            Return New ASDirectory(Path.GetTempPath, "SELNOTIX", True)
        End Get
    End Property

    Friend ReadOnly Property LogFolder() As ASDirectory
        Get
            Return m_logFolder
        End Get
    End Property

    Friend ReadOnly Property GroupFolder() As ASDirectory
        Get
            Return m_groupFolder
        End Get
    End Property

    Friend ReadOnly Property GroupOnShareFolder() As ASDirectory
        Get
            Return m_groupOnShareFolder
        End Get
    End Property

    Friend ReadOnly Property SessionControlFolder() As ASDirectory
        Get
            Return m_sessionControlFolder
        End Get
    End Property


    ''' <summary>
    ''' Returns the same folder as GroupFolder, so zip files share the temp Group folder with its
    ''' Log subfolder.
    ''' </summary>
    Friend ReadOnly Property ZipFilesFolder() As ASDirectory
        Get
            Return m_groupFolder
        End Get
    End Property

    Friend ReadOnly Property SystemFolder() As ASDirectory
        Get
            Return m_systemFolder
        End Get
    End Property

    Friend ReadOnly Property LogFilePath() As String
        Get
            Return Path.Combine(m_logFolder.Name, m_logFileName)
        End Get
    End Property

    Friend ReadOnly Property SettingsFilePath() As String
        Get
            Return Path.Combine(m_groupOnShareFolder.Name, m_settingsFileName)
        End Get
    End Property

    Friend ReadOnly Property EditLockFilePath() As String
        Get
            Return Path.Combine(m_sessionControlFolder.Name, "editlock.now")
        End Get
    End Property

    Friend Property WebServiceLocation() As WsLocation
        Get
            Return m_webserviceLocation
        End Get
        Set(ByVal value As WsLocation)
            m_webserviceLocation = value
        End Set
    End Property

    ''' <summary>
    ''' Order matters: the share folder builds on the system folder and session control on the share
    ''' folder, and the log folder must be set before LogFilePath is read for the logger. The group
    ''' and log folders come from the temp path, not from the root.
    ''' </summary>
    Private Sub SetFolders()
        m_systemFolder = New ASDirectory(m_rootFolder, "System", True)
        m_groupFolder =
            New ASDirectory(Me.AsTempFolder, "Group", True)
        m_groupOnShareFolder = New ASDirectory(m_systemFolder, "Group", True)
        m_sessionControlFolder =
            New ASDirectory(m_groupOnShareFolder, "Session Control", True)
        m_settingsFolder = m_groupOnShareFolder
        m_logFolder = New ASDirectory(m_groupFolder, "Log", True)
        ASLogManager.Instance.UseFileLog(Me.LogFilePath, "All",
                                         "%date{dd-MM-yy HH:mm:ss} %-5level %logger [%thread] - %message%newline")
    End Sub

    Private Sub SetAsTempFolder()
        m_groupFolder =
            New ASDirectory(Me.AsTempFolder, "Group", True)
        m_logFolder = New ASDirectory(m_groupFolder, "Log", True)
        ASLogManager.Instance.UseFileLog(Me.LogFilePath, "All",
                                         "%date{dd-MM-yy HH:mm:ss} %-5level %logger [%thread] - %message%newline")
    End Sub


    ''' <summary>
    ''' Returns the bare names of the immediate subfolders of root\accountID, not full paths, or an
    ''' empty list when that account folder is missing.
    ''' </summary>
    Friend Function GetIncludeFolders(ByVal accountID As String) As List(Of String)
        Dim folders As New List(Of String)
        Dim accountFolder As New ASDirectory(Path.Combine(m_rootFolder.Name, accountID))
        If accountFolder.Exists Then
            For Each aDir As DirectoryInfo In accountFolder.DirectoryInfo.GetDirectories
                If aDir.Exists Then
                    folders.Add(aDir.Name)
                End If
            Next
        End If
        Return folders
    End Function

    ''' <summary>
    ''' Only first-level folders whose name has exactly three characters count as accounts, so "A01"
    ''' is listed while "System" is skipped; a missing root gives an empty list.
    ''' </summary>
    Friend Function GetAllAccountIDs() As List(Of String)
        Dim accounts As New List(Of String)
        If m_rootFolder.Exists Then
            For Each aFolder As DirectoryInfo In m_rootFolder.DirectoryInfo.GetDirectories
                If aFolder.Exists Then
                    If aFolder.Name.Length = 3 Then
                        accounts.Add(aFolder.Name)
                    End If
                End If
            Next
        End If

        Return accounts

    End Function


End Class
