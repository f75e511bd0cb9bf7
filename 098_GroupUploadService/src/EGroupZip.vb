' Holds one account's upload settings and derives its zip names and folders from the account ID
' and a GroupLocation. The metadata object, the temporary folder and the two upload flags are set
' after construction, and EGroupMetaData reads TempDir and AccountID from here.
Imports SelnoTix.Utility.ASIoUtility

Friend Class EGroupZip

  Private m_includeFolders As List(Of String)
  Private m_metadata As EGroupMetaData
  Private m_accountID As String
  Private m_includeAllFolders As Boolean
  Private m_groupLocation As GroupLocation
  Private m_tempDir As ASDirectory

  Sub New(ByVal xIncludeAccount As IncludeAccount, ByVal groupLocation As GroupLocation)
    ' ToList copies the subfolder sequence into a new list, so edits through IncludeFolders leave
    ' the IncludeAccount's own sequence alone.
    m_includeFolders = xIncludeAccount.IncludeSubfolders.ToList
    m_accountID = xIncludeAccount.AccountID
    m_includeAllFolders = xIncludeAccount.IncludeAllInRootFolder
    m_groupLocation = groupLocation
  End Sub

  Friend Property IncludeFolders As List(Of String)
    Get
      Return m_includeFolders
    End Get
    Set(value As List(Of String))
      m_includeFolders = value
    End Set
  End Property

  Friend ReadOnly Property IncludeAll As Boolean
    Get
      Return m_includeAllFolders
    End Get
  End Property

  Friend Property MetadataFile As EGroupMetaData
    Get
      Return m_metadata
    End Get
    Set(value As EGroupMetaData)
      m_metadata = value
    End Set
  End Property

  Friend ReadOnly Property ZipFileName As String
    Get
      ' Account "A1" gives "A1PPS8Group.zip", and OldZipFileName gives "A1PPS8GroupOld.zip". Both
      ' paths below sit in the location's zip files folder.
      Return m_accountID + "PPS8Group.zip"
    End Get
  End Property

  Friend ReadOnly Property OldZipFileName As String
    Get
      Return m_accountID + "PPS8GroupOld.zip"
    End Get
  End Property

  Friend ReadOnly Property AccountID As String
    Get
      Return m_accountID
    End Get
  End Property

  Friend ReadOnly Property OldZipFilePath
    Get
      Return IO.Path.Combine(m_groupLocation.ZipFilesFolder.Name, OldZipFileName)
    End Get
  End Property

  Friend ReadOnly Property NewZipFilePath
    Get
      Return IO.Path.Combine(m_groupLocation.ZipFilesFolder.Name, ZipFileName)
    End Get
  End Property

  Friend ReadOnly Property AccountDir() As ASDirectory
    Get
      ' A new ASDirectory is built on each read, under the root folder and named by the account
      ' ID.
      Return New ASDirectory(m_groupLocation.RootFolder, AccountID, False)
    End Get
  End Property

  Friend Property TempDir As ASDirectory
    Get
      Return m_tempDir
    End Get
    Set(value As ASDirectory)
      m_tempDir = value
    End Set
  End Property

  Friend Property ShouldBeUploaded As Boolean
  Friend Property ReadyToBeUploaded As Boolean

End Class
