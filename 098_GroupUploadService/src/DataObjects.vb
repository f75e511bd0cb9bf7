' Holds the per-account data that the upload controller passes between its steps, and writes the
' group.info manifest. EGroupZip is filled from an IncludeAccount. As the controller runs, it then
' carries the temp folder, the zip paths, the metadata and the ShouldBeUploaded and
' ReadyToBeUploaded flags. EGroupMetaData reads that EGroupZip's temp folder and writes group.info
' into it, listing the account and the files found there.
Imports Xceed.Compression
Imports Xceed.FileSystem
Imports Xceed.Zip
Imports SelnoTix.Utility.ASIoUtility

Public Enum ESourceType
    BankFile
    File
End Enum

Public Class EGroupMetaData
    ''' <summary>
    ''' The controller matches this name by substring when it leaves the manifest out of its
    ''' comparisons.
    ''' </summary>
    Public Const FILE_NAME As String = "group.info"
    Public AccountID As String
    Public SourceType As ESourceType
    Public DocumentType As String
    Public Format As String
    Public Version As String
    Public FolderStructure As String
    Public FileCount As Integer
    Public GroupZip As EGroupZip

    Public Sub New(ByVal zip As EGroupZip)
        GroupZip = zip
    End Sub

    ''' <summary>
    ''' Needs GroupZip.TempDir to be set and filled; the controller calls this after copying and
    ''' filtering. The file is overwritten, not appended to.
    ''' </summary>
    Friend Sub CreateMetadataFile()
        AccountID = GroupZip.AccountDir.Name.Replace("GroupInclude", "")
        SourceType = ESourceType.BankFile
        DocumentType = "Bank"
        Format = "Data"
        'Don't need version - always using latest

        Dim info As String
        info = "Account:" + AccountID + System.Environment.NewLine

        Dim files As New List(Of String)
        ' Files are listed before group.info is written, so when the temp folder was freshly made,
        ' FileCount and the list leave the manifest out.
        files = My.Computer.FileSystem.GetFiles(GroupZip.TempDir.Path, FileIO.SearchOption.SearchAllSubDirectories, "*").ToList()
        FileCount = files.Count
        info += "File Count:" + FileCount.ToString & System.Environment.NewLine
        Dim filesToAppend As New List(Of String)
        For Each file In files
            ' Paths are made relative by stripping the temp path plus a backslash, so
            ' TempDir\In\a.txt becomes In\a.txt.
            filesToAppend.Add(file.Replace(GroupZip.TempDir.Path & "\", ""))
        Next
        filesToAppend = filesToAppend.Distinct().ToList()
        For Each file In filesToAppend
            ' The result is "Account:" and the ID, "File Count:" and the number, then one relative
            ' path per line, e.g. Account:A1, File Count:2, In\a.txt, In\b.txt.
            info += file & System.Environment.NewLine
        Next

        My.Computer.FileSystem.WriteAllText(GroupZip.TempDir.Path & "\" + FILE_NAME, info, False)
        Dim metadata As ASFileName = New ASFileName(GroupZip.TempDir, FILE_NAME, True)
    End Sub
End Class

Public Class EGroupZip

    Public AccountID As String
    Public GroupLocation As GroupLocation

    ''' <summary>
    ''' Both zip paths are stored as Object, and the controller converts them with CStr before use.
    ''' </summary>
    Private m_oldZipFilePath As Object
    Private m_newZipFilePath As Object
    Private m_newZip As ZipArchive
    ''' <summary>
    ''' Defaults to including every folder; IncludeFolders is consulted only when this is False.
    ''' </summary>
    Private m_includeAllFolders As Boolean = True
    Private m_includeFolders As New List(Of String)
    Private m_zipFileName As String = ""
    Private m_metadataFile As EGroupMetaData
    Private m_shouldBeUploaded As Boolean
    Private m_readyToBeUploaded As Boolean
    Private m_tempDir As ASDirectory


    ''' <summary>
    ''' Folder settings are taken over only when the account restricts folders; otherwise IncludeAll
    ''' stays True and IncludeFolders stays empty. The account's list is assigned by reference, not
    ''' copied.
    ''' </summary>
    Public Sub New(ByVal account As IncludeAccount, ByVal location As GroupLocation)
        AccountID = account.ID
        GroupLocation = location
        If Not account.IncludeAllFolders Then
            IncludeAll = account.IncludeAllFolders
            IncludeFolders = account.IncludeFolders
        End If
        ZipFileName = account.FileName

    End Sub

    Public ReadOnly Property AccountDir As ASDirectory
        Get
            ' A new ASDirectory is built on every read, from the group folder,
            ' GROUP_ACCOUNT_PREFIX and AccountID.
            Return New ASDirectory(GroupLocation.GroupFolder, GROUP_ACCOUNT_PREFIX & AccountID)
        End Get
    End Property

    Public Property OldZipFilePath As Object
        Get
            Return m_oldZipFilePath
        End Get
        Set(value As Object)
            m_oldZipFilePath = value
        End Set
    End Property

    Public Property NewZipFilePath As Object
        Get
            Return m_newZipFilePath
        End Get
        Set(value As Object)
            m_newZipFilePath = value
        End Set
    End Property

    Public Property NewZip As ZipArchive
        Get
            Return m_newZip
        End Get
        Set(value As ZipArchive)
            m_newZip = value
        End Set
    End Property

    Public Property IncludeAll As Boolean
        Get
            Return m_includeAllFolders
        End Get
        Set(value As Boolean)
            m_includeAllFolders = value
        End Set
    End Property

    Public Property IncludeFolders As List(Of String)
        Get
            Return m_includeFolders
        End Get
        Set(value As List(Of String))
            m_includeFolders = value
        End Set
    End Property

    Public Property ZipFileName As String
        Get
            Return m_zipFileName
        End Get
        Set(value As String)
            m_zipFileName = value
        End Set
    End Property

    Public Property MetadataFile As EGroupMetaData
        Get
            Return m_metadataFile
        End Get
        Set(value As EGroupMetaData)
            m_metadataFile = value
        End Set
    End Property

    Public Property ShouldBeUploaded As Boolean
        Get
            Return m_shouldBeUploaded
        End Get
        Set(value As Boolean)
            m_shouldBeUploaded = value
        End Set
    End Property

    Public Property ReadyToBeUploaded As Boolean
        Get
            Return m_readyToBeUploaded
        End Get
        Set(value As Boolean)
            m_readyToBeUploaded = value
        End Set
    End Property

    Public Property TempDir As ASDirectory
        Get
            Return m_tempDir
        End Get
        Set(value As ASDirectory)
            m_tempDir = value
        End Set
    End Property
End Class
