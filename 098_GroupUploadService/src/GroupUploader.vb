Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.Foundation.ASWebServices.Interfaces
Imports SelnoTix.Utility.ASErrorHandling
Public Class GroupUploader
  Implements IGroupUploader

  Private m_WS As IControlPanelService
  Private m_logger As ASLog = ASLogManager.Instance.GetLogger(GetType(GroupUploader))
  Private m_controller As CGroupUploadController
  Private m_infoController As CGroupUploadInfoController

  Public Event Progress(ByVal PercentDone As Short)

  Sub New(ByVal controller As CGroupUploadController)
    m_controller = controller
    m_infoController = controller.InfoController
  End Sub

  Friend Property FileToUploadPath As String Implements IGroupUploader.FileToUploadPath
  Friend Property RemoteFileName As String Implements IGroupUploader.RemoteFileName

  Friend Sub DoUpload()

    ' Loop through the bytes of the binary file 8000 bytes at a time, 
    ' placing chunks of a file into the binary content structure.  
    ' Whenever the binary structure is full:  it's ready for marshaling.
    ' If the file cleanly broke into the 8000-byte chunks, the binary structure
    ' holds a part, but isn't complete:  the local variable is still populated
    ' but the remote object doesn't know that.  In the instance of changing a file 
    ' state we don't necessarily know that the chunk being sent is the last one we 
    ' need to send, so we set the boolean isLast flag in the structure. This allows
    ' the front end to signal to the server code that the file is still in the process
    ' of being received, but that all of the parts have arrived:  if this boolean is
    ' true the file can then be committed.
    ' If none of the 8000-byte chunks contain the last of the file, the remote
    ' object would never realize that it got all of the file - hence the odd, final
    ' structure upload at the bottom.  Review what is happening in the function
    ' and trace through some examples to fully understand what is happening here.

    Const chunkSize As Integer = 8000 ' 8K bytes
    Dim strRep As String
    Dim length As Integer
    Dim pos As Integer
    Dim bytes As Byte()
    Dim firstTime As Boolean


    Using fs As New System.IO.FileStream(FileToUploadPath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)

      Using br As New IO.BinaryReader(fs)
        ' The whole file is read into memory. Its length is converted to Integer, so the file must
        ' be under 2 GB.
        bytes = br.ReadBytes(New System.IO.FileInfo(FileToUploadPath).Length)
      End Using
    End Using

    ' Chunks are cut from the Base64 text, not the raw bytes. A 12,000-byte file gives 16,000
    ' characters.
    strRep = Convert.ToBase64String(bytes)
    length = strRep.Length

    ' Mid$ positions start at 1.
    pos = 1

    ' This is used to determine when we've gone through the loop once.
    firstTime = True

    ' Go through the myBuff, sending chunkSize-byte chunks to the 
    ' server to place into the file.
    Dim x As Boolean
    Do Until x
      ' With 16,000 characters, the first pass sends characters 1 to 8000. At pos 8001, 16,000 -
      ' 8001 = 7,999 is at most 8000, so the remaining 8000 characters go as the last part. With
      ' 8001 characters, one part of 8001 is sent. With an empty file, one empty part is sent,
      ' flagged both first and last.
      If length - pos <= chunkSize Then
        ' If this is the last chunk, upload it, get new samples.
        UploadDocument(RemoteFileName, Mid$(strRep, pos, (length - pos) + 1), firstTime, True)
        Exit Sub
      Else
        ' If this isn't the last chunk, make sure the isLast flag is 
        ' set to false; upload it, get new samples.
        UploadDocument(RemoteFileName, Mid$(strRep, pos, chunkSize), firstTime, False)
        pos = pos + chunkSize
        firstTime = False
      End If
    Loop

  End Sub

  Private Sub UploadDocument(id As String, chunk As String, firstPart As Boolean, lastPart As Boolean)
    ' Parts go strictly in order, because each call blocks until the service call completes. A
    ' failure surfaces from Wait as an AggregateException.
    Dim uploadTask As Task = Task.Run(Async Function()
                                        Await m_WS.SpeciaUpload_UploadDocumentPartAsync(id, chunk, firstPart, lastPart)
                                      End Function)

    uploadTask.Wait()
  End Sub

  ''' <summary>
  ''' This sets m_WS, so DoUpload must only run after it. On failure the function returns the
  ''' default False.
  ''' </summary>
  Private Function CanUpload() As Boolean Implements IGroupUploader.CanUpload
    m_WS = WebServiceFactoryFacade.GetControlPanelService
    If m_controller.GroupLocation.WebServiceLocation = WsLocation.TestServer Then
      ' On the EU setting, every ".com" in the endpoint becomes ".eu" before the service is
      ' fetched again.
      WebServiceFactoryFacade.RegisterControlPanelService(m_WS.ControlPanelServiceEndpoint.Replace(".com", ".eu"))
      m_WS = WebServiceFactoryFacade.GetControlPanelService
    End If
    Try
      m_WS.TestConnect()
      Return True
    Catch ex As Exception
      m_controller.Success = False
      m_infoController.ProcessError(System.Reflection.MethodBase.GetCurrentMethod.Name, "", m_logger, ex)
    End Try
  End Function

  Friend Sub UploadToWeb()
    If CanUpload() Then
      DoUpload()
    End If
  End Sub

  Private Sub IGroupUploader_UploadToWeb() Implements IGroupUploader.UploadToWeb
    UploadToWeb()
  End Sub
End Class
