''' <summary>
''' Declares the uploader contract, a registry-or-disk mode choice, and production or test
''' web-service targets.
''' </summary>
Public Interface IGroupUploader
    Sub UploadToWeb()
    Function CanUpload() As Boolean
    Property FileToUploadPath As String
    Property RemoteFileName As String
End Interface

Public Enum GUModeEnum

    [ReadFromRegistry] = 1
    [ReadFromDisk] = 2

End Enum

Enum WsLocation
    ProductionServer = 1
    TestServer = 2
End Enum
