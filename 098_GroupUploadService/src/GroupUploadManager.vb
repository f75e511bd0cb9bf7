' Runs one upload session. It checks the network, then reads the shared data path and upload
' region from the registry. From these it builds a GroupLocation and hands it to a
' CGroupUploadController, which processes the accounts. Progress and errors go through one
' CGroupUploadInfoController. When processing throws, leftover old zip files are removed, and zip
' password failures raised by the controller's events are retried from console input.
Imports Microsoft.Win32
Imports Xceed.FileSystem
Imports Xceed.Zip
Imports SelnoTix.Utility.ASErrorHandling
Imports SelnoTix.Utility.ASIoUtility
Imports SelnoTix.Foundation.ASWebServices

Public Class GroupUploadManager
  Private WithEvents m_events As New ZipEvents
  Private m_RetryCounter As Integer = 0
  Private m_rootFolder As ASDirectory
  Private m_groupUploadController As CGroupUploadController
  Private m_logger As ASLog = ASLogManager.Instance.GetLogger(GetType(GroupUploadManager))
  Private m_infoController As CGroupUploadInfoController
  Private m_groupLocation As GroupLocation

  Public Sub New()
    ' A default location is built first so the log file path is known before the registry is read.
    ' Process later replaces the location, but the info controller keeps this log path.
    m_groupLocation = New GroupLocation()
    m_infoController = New CGroupUploadInfoController()
    m_infoController.LogFilePath = m_groupLocation.LogFilePath
    InitializeWebServiceFactories()
  End Sub

  Private Sub InitializeWebServiceFactories()
    WebServiceFactoryFacade.RegisterControlPanelService(Nothing)
  End Sub

  Public Sub Process()
    m_infoController.ProcessInfo("*****************Start session********************", "", m_logger)
    If Not My.Computer.Network.IsAvailable Then
      m_infoController.ProcessError("Group Upload failed", " Network connection not available", m_logger, Nothing)
    Else
      'Look in registry to get the path to shareddata folder
      Try
        Dim sharedDataPath = GetValueFromRegistry("SharedDataPath")
        If Not String.IsNullOrEmpty(sharedDataPath) Then
          m_rootFolder = New ASDirectory(sharedDataPath)
          m_groupLocation = New GroupLocation(m_rootFolder)
          Dim uploadTLD = GetValueFromRegistry("GroupUploadTLD")
          ' Only the exact value "EU" selects TestServer. GroupUploader.CanUpload then swaps
          ' ".com" for ".eu" in the service endpoint.
          If (Not String.IsNullOrEmpty(uploadTLD) AndAlso uploadTLD = "EU") Then
            m_groupLocation.WebServiceLocation = WsLocation.TestServer
          End If
          ProcessGroupUpload()
        Else
          m_infoController.ProcessError("Group Upload failed", " SharedDataPath key is null or empty", m_logger, Nothing)
        End If
      Catch ex As Exception
        m_infoController.ProcessError("Group Upload failed", " Could not locate PPS Share folder", m_logger, ex)
      End Try
    End If

    m_infoController.ProcessInfo("*****************End session********************" + vbNewLine, "", m_logger)
  End Sub

  Private Sub ProcessGroupUpload()

    Try
      m_groupUploadController = New CGroupUploadController
      m_groupUploadController.GroupLocation = m_groupLocation
      m_groupUploadController.InfoController = m_infoController
      ' Assigning a WithEvents field moves the ItemException handler onto the controller's event
      ' source.
      m_events = m_groupUploadController.Events
      m_groupUploadController.ProcessGroupAccounts()
    Catch ex As Exception
      m_infoController.ProcessError("Group Upload failed", System.Reflection.MethodBase.GetCurrentMethod.Name, m_logger, ex)
      DeleteOldZipOnError()
    End Try

    ' This two-second pause runs after every session, whether processing succeeded or threw.
    Threading.Thread.Sleep(2000)

  End Sub

  Private Function GetValueFromRegistry(ByVal key As String) As String
    Dim group As RegistryKey
    Dim retVal As String = String.Empty

    group = Registry.LocalMachine.OpenSubKey("SOFTWARE\SELNOTIX\PPS8\CurrentVersion\Common\InstallRoot", False)

    Dim ValueNames() As String = group.GetValueNames
    'Go through value names for the appropriate instance; go through its value/name pairs. Collect data dependening on Value Names
    For Each ValueName In ValueNames
      ' When the value name is absent, no match is found and String.Empty is returned, which
      ' Process treats as a missing key.
      If ValueName = key Then
        retVal = CStr(group.GetValue(key))
        Exit For
      End If
    Next
    group.Close()
    m_infoController.ProcessInfo("Expected  value for Registry Key:  " + key + vbNewLine, "Value returned: " + retVal, m_logger)
    Return retVal
  End Function

  Private Sub DeleteOldZipOnError()
    ' The pattern matches names ending in old.zip, including the OldZipFileName form
    ' (case-insensitive on Windows), and searches only the top level of the zip folder.
    For Each item As String In My.Computer.FileSystem.GetFiles(m_groupLocation.ZipFilesFolder.Name, FileIO.SearchOption.SearchTopLevelOnly, "*old.zip")
      My.Computer.FileSystem.DeleteFile(item)
    Next
  End Sub

  Public Sub m_events_ItemException(ByVal sender As Object, ByVal e As ItemExceptionEventArgs) Handles m_events.ItemException
    If TypeOf e.CurrentItem Is ZippedFile Then
      If TypeOf e.Exception Is InvalidDecryptionPasswordException Then
        ' The counter is never reset, so each manager retries at most three times in total. At
        ' counts 0, 1 and 2 a console password is read and the item is retried; any later failure
        ' ignores the item.
        If m_RetryCounter < 3 Then
          CType(e.CurrentItem.RootFolder, ZipArchive).DefaultDecryptionPassword = Console.ReadLine()
          e.Action = ItemExceptionAction.Retry
          m_RetryCounter += 1
        Else
          e.Action = ItemExceptionAction.Ignore
        End If
      End If
    End If
  End Sub
End Class
