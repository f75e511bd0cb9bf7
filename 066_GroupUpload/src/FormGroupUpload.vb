' Runs a one-shot group upload from the system tray: the form's constructor registers the web
' service factory and starts the legacy application layer, then Load fetches the group settings,
' picks files from the assets folder by wildcard, zips them with a generated info file and sends
' the zip in base64 chunks. All user feedback goes through balloon tips on a tray icon, and every
' step records its outcome through WriteLOG. WriteLOG clears the shared success flag on any error,
' and Load reads that flag to choose the final message. A timer enabled at the end of Load closes
' the process. ASFileSender does the chunked transfer and reports progress back through its
' Progress event.
Imports SelnoTix.Legacy
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.PublicInterfaces
Imports SelnoTix.Foundation
Imports SelnoTix.Foundation.ASWebServices.Interfaces
Imports Xceed.Zip
Imports Xceed.FileSystem
Imports System.IO
Imports System.Net

Partial Public Class FormGroupUpload

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows.Forms Form Designer.
        InitializeComponent()
        ' Registration must run before Load or any ASFileSender field initializer asks the facade
        ' for the control panel service.
        InitializeWebServiceFactories()

        'Add any initialization after the InitializeComponent() call
        ' The settings of the legacy layer (accounts, users, folders) are read through the application.
        ASConfiguration.EApplication.StartApplication(SelnoTix.Domain.ManagerFactory.MManagerFactory.Instance)
        ' The accessor is set only after StartApplication, so it holds the started instance.
        EApplicationAccessor.SetApplicationInstance(ASConfiguration.EApplication.Instance)

    End Sub

    Private Sub InitializeWebServiceFactories()
        WebServiceFactoryFacade.RegisterControlPanelService(Nothing)
    End Sub

    Private MyService As IControlPanelService
    ''' <summary>
    ''' WithEvents lets MySender_Progress receive chunk progress while Upload runs on the UI thread.
    ''' </summary>
    Private WithEvents MySender As ASFileSender
    ''' <summary>
    ''' Receives the zip copy events handled by the m_events_* methods.
    ''' </summary>
    Private WithEvents m_events As New ZipEvents

    Private GroupTrayIcon As New NotifyIcon
    ''' <summary>
    ''' Starts True and only ever changes to False, through WriteLOG(False, ...); Load reads it
    ''' after GroupUpload to pick the final balloon.
    ''' </summary>
    Private success As Boolean = True

    ''' <summary>
    ''' Shared between the progression handler, which resets it, and the exception handler, which
    ''' counts password retries against a limit of three.
    ''' </summary>
    Private m_RetryCounter As Int32 = 0
    ''' <summary>
    ''' Used by AddFilesToZip as the archive's default compression method.
    ''' </summary>
    Private m_method As Xceed.Compression.CompressionMethod = Xceed.Compression.CompressionMethod.Deflated
    ' ************************************************************************
    '   Main ()
    ' ************************************************************************
    <STAThread()> Public Shared Sub Main()
        ' Runs the default form instance, so Load performs the whole job and the timer ends it.
        Application.Run(My.Forms.FormGroupUpload)
    End Sub

    Private Sub FormGroupUpload_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GroupTrayIcon.Icon = My.Resources.TrueUpdate2
        GroupTrayIcon.Visible = True


        ' Pumps pending messages so the tray icon can appear before the synchronous work below
        ' blocks the UI thread.
        Application.DoEvents()

        ' Only a balloon is shown here; the upload is still attempted and success is not changed.
        If My.Computer.Network.IsAvailable = False Then
            GroupTrayIcon.ShowBalloonTip(200, "Group Upload failed.", "Network connection not available.", ToolTipIcon.Error)
        End If

        MyService = WebServiceFactoryFacade.GetControlPanelService

        Try
            ' A failed test only produces a balloon; GroupUpload still runs and reports its own
            ' errors through the log.
            MyService.TestConnect()
        Catch ex As Exception
            GroupTrayIcon.ShowBalloonTip(200, "Group Upload failed. Unabele to contact WebService", ex.Message, ToolTipIcon.Error)
        End Try

        GroupUpload()

        If success = True Then
            GroupTrayIcon.ShowBalloonTip(200, "PPS Group data uploaded.", "Success.", ToolTipIcon.Info)
        Else
            GroupTrayIcon.ShowBalloonTip(200, "PPS Group failed.", "Please view log for details.", ToolTipIcon.Error)
        End If

        Timer1.Enabled = True

    End Sub

    Private Sub GroupUpload()
        Dim MyDataSet As System.Data.DataSet
        Dim GroupFileName As String
        Dim SelectionWildCards() As String
        Dim ExclusionWildCards() As String

        Try
            ' Credentials come from the default account; if the call throws, the error is logged,
            ' which marks the run failed, and nothing else is done.
            MyDataSet = MyService.GetGroupInfo(PPS2CBSettings.Username(MSettingsManager.Instance.GetDefaultAccount), PPS2CBSettings.Password(MSettingsManager.Instance.GetDefaultAccount))
        Catch exc As Exception
            WriteLOG(False, "Calling GetGroupInfo failed (check username/group settings for user):" & exc.Message)
            Exit Sub
        End Try

        Try
            ' Row 0 supplies the remote file name and two comma-separated wildcard lists; a
            ' missing table or row throws and lands in the outer handler at the end.
            GroupFileName = MyDataSet.Tables(0).Rows(0).Item(0)
            SelectionWildCards = Split(MyDataSet.Tables(0).Rows(0).Item(1), ",")
            ExclusionWildCards = Split(MyDataSet.Tables(0).Rows(0).Item(2), ",")

            WriteLOG(True, "GroupFileName:" & GroupFileName & " SelectionWildCards:" & MyDataSet.Tables(0).Rows(0).Item(1) & " ExclutionWildCards:" & MyDataSet.Tables(0).Rows(0).Item(2))

            Dim GroupNames As New Hashtable
            Dim File As FileInfo

            Try
                ' The license is set before any Xceed archive is built; a failure is logged and
                ' processing continues.
                Xceed.Zip.Licenser.LicenseKey = PPS2CBSettings.XceedLicenceKey
            Catch exc As Exception
                WriteLOG(False, "Setting Xceed Zip License:" & exc.Message)
            End Try

            Try
                ' Hashtable keys act as a set, so a file matched by several wildcards is added
                ' once; e.g. "*.txt,a*.txt" lists a.txt only once.
                For Each WildCard As String In SelectionWildCards
                    Dim DirInfo As New DirectoryInfo(PPS2CBSettings.AssetsDir(Nothing))
                    For Each File In DirInfo.GetFiles(WildCard)
                        If GroupNames.ContainsKey(File.ToString) = False Then
                            GroupNames.Add(File.ToString, "")
                            GroupTrayIcon.ShowBalloonTip(100, "Group Upload", "Selecting File(s):" & File.ToString, ToolTipIcon.Info)
                        End If
                    Next
                Next
            Catch exc As Exception
                WriteLOG(False, "Selecting files:" & exc.Message)
            End Try

            Try
                ' Exclusion runs after selection and only removes names already selected, so an
                ' exclusion wildcard matching nothing selected has no effect.
                For Each WildCard As String In ExclusionWildCards
                    Dim DirInfo As New DirectoryInfo(PPS2CBSettings.AssetsDir(Nothing))
                    For Each File In DirInfo.GetFiles(WildCard)
                        If GroupNames.ContainsKey(File.ToString) = True Then
                            GroupNames.Remove(File.ToString)
                            GroupTrayIcon.ShowBalloonTip(100, "Group Upload", "Removing File(s):" & File.ToString, ToolTipIcon.Info)

                        End If
                    Next
                Next
            Catch exc As Exception
                WriteLOG(False, "Excluding files:" & exc.Message)
            End Try

            ' Writes Group.nfo into the assets folder before zipping, so the "group.nfo" entry
            ' added to the mask below can be picked up.
            WriteInfo()

            Dim ZipFileText As String = ""
            Try
                For Each Key As String In GroupNames.Keys
                    ' Each selected name is followed by "|"; names "a.txt" and "b.txt" give
                    ' "a.txt|b.txt|".
                    ZipFileText &= Key & "|"
                Next

                WriteLOG(True, "Files selected for Group upload:" & ZipFileText)
            Catch exc As Exception
                WriteLOG(False, "Creating file-list:" & exc.Message)
            End Try

            Try
                Dim GroupFilePath As String = IO.Path.Combine(PPS2CBSettings.PPSTempDir, "group.zip")
                ' The pipe-joined names plus the info file are passed to AddFilesToZip as a single
                ' filter, searched recursively from the assets folder with an empty password.
                AddFilesToZip(GroupFilePath, PPS2CBSettings.AssetsDir(Nothing), ZipFileText & "group.nfo|", True, "")
                Try
                    MySender = New ASFileSender(GroupFilePath)
                    ' 8000 base64 characters per service call, replacing ASFileSender's default of
                    ' 3000.
                    MySender.ChunkSize = 8000
                    MySender.Upload(GroupFileName)

                    WriteLOG(True, "Group file uploaded")
                Catch exc As Exception
                    WriteLOG(False, "Uploading Group file:" & exc.Message)
                End Try

            Catch exc As Exception
                WriteLOG(False, "Adding files to zip:" & exc.Message)
            End Try

        Catch exc As Exception
            WriteLOG(False, "Getting GroupFileName, SelectionWildCards and ExclutionWildCards from dataset")
        End Try

    End Sub

    ''' <summary>
    ''' Every failure inside is swallowed without logging, so a missing info file does not change
    ''' the success flag.
    ''' </summary>
    Public Sub WriteInfo()
        Try
            ' The file is recreated on each run, replacing any earlier Group.nfo.
            Using writer As StreamWriter = IO.File.CreateText(PPS2CBSettings.AssetsDir(Nothing) & "\Group.nfo")
            writer.Write("Time:" & Now() & ControlChars.CrLf)
            writer.Write("Workstation Description:" & PPS2CBSettings.WorkstationDescription & ControlChars.CrLf)
            writer.Write("Contact Name:" & PPS2CBSettings.ContactName & ControlChars.CrLf)
            writer.Write("PPSDir:" & PPS2CBSettings.AssetsDir(Nothing) & ControlChars.CrLf)
            writer.Write("PPSName:" & PPS2CBSettings.PPSName(PPS2CBSettings.GetCurrentAccount) & ControlChars.CrLf)
            writer.Write("Username:" & PPS2CBSettings.Username(PPS2CBSettings.GetCurrentAccount) & ControlChars.CrLf)
            writer.Write("PC Name:" & My.Computer.Name & ControlChars.CrLf)
            writer.Write("OSVersion:" & My.Computer.Info.OSVersion & "/" & My.Computer.Info.OSFullName & ControlChars.CrLf)
            writer.Write("PC UserName:" & System.Environment.UserName & ControlChars.CrLf)
            writer.Write("PC DomainName:" & System.Environment.UserDomainName & ControlChars.CrLf)
            writer.Write("IP:" & GetIPAddress() & ControlChars.CrLf)
            End Using
        Catch exc As Exception
        End Try
    End Sub
    Private Function GetIPAddress() As String
        Dim ipstr As String = String.Empty
        ' Each address is followed by "/", so two addresses give "a/b/" and a host with none gives
        ' an empty string.
        For Each ip As System.Net.IPAddress In System.Net.Dns.GetHostAddresses(System.Net.Dns.GetHostName)
            ipstr &= ip.ToString & "/"
        Next
        Return ipstr
    End Function
    ''' <summary>
    ''' The parameter success shadows the field; only Me.success refers to the form's flag.
    ''' </summary>
    Public Sub WriteLOG(ByVal success As Boolean, ByVal LogText As String)


        Dim log As FileInfo
        Try
            log = New FileInfo(Path.Combine(MFileLocationsManager.Instance.PPSTrayLogDir, "GroupUpload.txt"))
            ' The log is deleted once over 20000 bytes and then restarted by AppendText below; if
            ' the file does not exist, reading Length throws and the exception is ignored.
            If log.Length > 20000 Then log.Delete()
        Catch exc As Exception
        End Try

        ' Marks the whole run failed before writing, so the flag changes even if writing the log
        ' fails.
        If success = False Then Me.success = False

        Try
            ' If building the path failed above, log is Nothing, this line throws and the entry is
            ' silently lost.
            Dim writer As StreamWriter = File.AppendText(log.FullName)
            If success = True Then
                writer.Write(Format(Now(), "[MM/dd/yyyy HH:mm:ss]") & " Success    " & LogText & ControlChars.CrLf)
            Else
                writer.Write(Format(Now(), "[MM/dd/yyyy HH:mm:ss] Error      ") & LogText & ControlChars.CrLf)
            End If
            writer.Close()
        Catch exc As Exception
        End Try

    End Sub

    Public Sub AddFilesToZip(ByVal zipFilename As String, ByVal sourceFolder As String, ByVal fileMask As String, ByVal recursive As Boolean, ByVal password As String)

        ' An empty folder throws ArgumentException, which GroupUpload logs as a zip failure.
        If sourceFolder.Length = 0 Then
            Throw New ArgumentException("You must specify a source folder from which files will be added to the zip file.", "sourceFolder")
        End If

        ' Create a DiskFile object.
        Dim zip_file As New Xceed.FileSystem.DiskFile(zipFilename)

        ' If the file doesn't exist, create it.
        If Not zip_file.Exists Then
            zip_file.Create()
        Else
            ' An existing archive is deleted and recreated, so the zip only ever holds this run's
            ' files.
            zip_file.Delete()
            zip_file.Create()
        End If
        ' Create a ZipFile object.
        Dim zip As New Xceed.Zip.ZipArchive(zip_file)

        ' Set the default compression method to "Deflated".
        zip.DefaultCompressionMethod = m_method

        ' Set the validity of the password used when no
        ' password is passed by the AddFiles() method.
        zip.DefaultEncryptionPassword = password

        ' Spanning is off, so the archive is written as one file.
        zip.AllowSpanning = False

        ' Call the CopyFilesTo method with appropriate parameters.
        Dim source As AbstractFolder = _
        New DiskFolder(sourceFolder)

        ' Copies matching files, including those in subfolders because recursive is True, raising
        ' ItemProgression and other events on m_events; the True argument allows existing entries
        ' to be replaced.
        source.CopyFilesTo(m_events, "Compressing", zip, _
        recursive, True, New Object() {fileMask})

        ' At this point, ZipArchive can be accessed, via the zip
        ' variable, to examine its content.
    End Sub

    Public Sub m_events_ItemProgression(ByVal sender As Object, ByVal e As Xceed.FileSystem.ItemProgressionEventArgs) Handles m_events.ItemProgression


        '   if CurrentItem is nothing it means that the info concerns all items

        If (e.CurrentItem IsNot Nothing And e.AllItems.Percent < 100) Then

            ' Any progress on a concrete item resets the password retry counter, so the three-try
            ' limit applies per item.
            m_RetryCounter = 0
            GroupTrayIcon.ShowBalloonTip(100, "Group Upload", "Compacting data:" & e.AllItems.Percent & "%", ToolTipIcon.Info)
        End If

    End Sub

    Public Sub m_events_ItemException(ByVal sender As Object, ByVal e As Xceed.FileSystem.ItemExceptionEventArgs) Handles m_events.ItemException

        '   An InvalidDecryptionPasswordException exception was
        '   detected, so ask the user for the correct password
        '   and try again a maximum of three times.
        If (TypeOf (e.CurrentItem) Is ZippedFile) AndAlso (TypeOf (e.Exception) Is InvalidDecryptionPasswordException) Then
            ' Up to three new passwords are read from the console and retried; after that the item
            ' is ignored and the copy goes on.
            If m_RetryCounter < 3 Then
                ' Get the password from the user and set for the fileSystem
                CType(e.CurrentItem.RootFolder, ZipArchive).DefaultDecryptionPassword = System.Console.ReadLine()
                ' Tells the extraction process to retry the operation
                e.Action = ItemExceptionAction.Retry
                ' Count for retries
                m_RetryCounter = m_RetryCounter + 1
            Else
                ' Stop retrying
                e.Action = ItemExceptionAction.Ignore
            End If
        End If

    End Sub

    ''' <summary>
    ''' Only acts when the archive reports Fail; it then waits for Enter on the console and tells
    ''' the archive to continue.
    ''' </summary>
    Public Sub m_events_DiskRequired(ByVal sender As Object, ByVal e As Xceed.Zip.DiskRequiredEventArgs) Handles m_events.DiskRequired

        '   A new disk was requested but DiskRequiredEventArgs.Action
        '   was set to Fail, so we prompt the user for a 
        '   new disk.
        If e.Action = Xceed.Zip.DiskRequiredAction.Fail Then

            ' Prompt the user for a new disk
            System.Console.WriteLine("Please insert a disk and press <Enter>.")
            System.Console.WriteLine("Press <Ctrl-C> to cancel the operation.")
            System.Console.ReadLine()

            ' Tell the archive to continue creating the disk
            e.Action = Xceed.Zip.DiskRequiredAction.Continue
        End If

    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The icon is hidden before End, which terminates the process at once without further form
        ' events.
        GroupTrayIcon.Visible = False
        End
    End Sub

    Private Sub MySender_Progress(ByVal PercentDone As Short) Handles MySender.Progress
        ' Shows each percentage raised by ASFileSender.Upload after a chunk is sent.
        GroupTrayIcon.ShowBalloonTip(100, "Group Upload", "Uploading data:" & PercentDone & "%", ToolTipIcon.Info)
    End Sub

End Class

''' <summary>
''' Sends one local file to the control panel service as base64 text split into ordered parts, with
''' first and last flags and progress events.
''' </summary>
Public Class ASFileSender
    ''' <summary>
    ''' Checked only before each non-final chunk; when set, Upload stops and returns an empty
    ''' string.
    ''' </summary>
    Public TryToCancel As Boolean
    ''' <summary>
    ''' Holds the base64 length of the last uploaded file, set by Upload.
    ''' </summary>
    Public Size As Integer
    Public Speed As String

    Private _path As String
    Private _FileGuid As String
    ''' <summary>
    ''' Obtained when the object is created, so the service factory must already be registered.
    ''' </summary>
    Private MyService As IControlPanelService = WebServiceFactoryFacade.GetControlPanelService
    ''' <summary>
    ''' Counts base64 characters, not bytes, and is limited to the Int16 range.
    ''' </summary>
    Private _ChunkSize As Int16 = 3000

    Public Event Progress(ByVal PercentDone As Int16)

    Public Property ChunkSize() As Int16
        Get
            Return _ChunkSize
        End Get
        Set(ByVal value As Int16)
            _ChunkSize = value
        End Set
    End Property

    Public Sub New(ByVal path As String)
        ' Only existing files are accepted; otherwise a plain Exception is thrown from the
        ' constructor.
        If System.IO.File.Exists(path) Then
            _path = path
        Else
            Throw New Exception("File does not exist")
        End If
    End Sub

    Public Function Upload(ByVal RemoteName As String) As String
        Dim file As System.IO.FileStream
        Dim reader As System.IO.BinaryReader
        Dim binFile() As Byte
        Dim txtFile As String
        Dim Myi As Integer = 1
        Dim IsFirst As Boolean = True
        TryToCancel = False

        _FileGuid = RemoteName ' Save this locally for each chuk or fromat

        file = New System.IO.FileStream(_path, System.IO.FileMode.Open)
        reader = New System.IO.BinaryReader(file)

        ' The whole file is read at once, so memory use grows with file size.
        binFile = reader.ReadBytes(CInt(New System.IO.FileInfo(_path).Length))
        reader.Close()

        ' Base64 expands the data by 4/3, e.g. a 6000-byte file gives 8000 characters.
        txtFile = System.Convert.ToBase64String(binFile)

        Size = txtFile.Length

        ' Myi is a 1-based Mid position; with Size 20000 and ChunkSize 8000, parts are 1-8000,
        ' 8001-16000, then 16001-20000 sent as last, with progress 40, 80 and 100.
        While (1 = 1)

            ' The final part runs from Myi to the end, so when Size is 8001 the whole text goes in
            ' a single part that is both first and last; an empty file sends one empty part.
            If Size - Myi <= ChunkSize Then
                UploadDocument(_FileGuid, Mid(txtFile, Myi, Size - Myi + 1), IsFirst, True)
                RaiseEvent Progress(100)
                System.Windows.Forms.Application.DoEvents()
                Exit While
            Else
                If TryToCancel = True Then
                    Exit While
                Else
                    UploadDocument(_FileGuid, Microsoft.VisualBasic.Mid(txtFile, Myi, ChunkSize), IsFirst, False)
                    Myi = Myi + ChunkSize
                    ' Progress uses the position after advancing, rounded by CShort.
                    RaiseEvent Progress(CShort((Myi / Size) * 100))
                    IsFirst = False
                End If
            End If
        End While

        If TryToCancel = True Then
            Return ""
        End If

        Return _FileGuid 'We should better return something else. The filename has nothing to do with the A|V process


    End Function

    Public Function Upload() As String
        ' Without a name, a new GUID string becomes the remote name and is returned.
        Return Upload(Guid.NewGuid.ToString)
    End Function

    Private Sub UploadDocument(ByVal id As String, ByVal chunk As String, ByVal firstPart As Boolean, ByVal lastPart As Boolean)
        ' Blocks until the part has been sent, keeping parts in order; a service failure surfaces
        ' from Wait as an AggregateException to Upload's caller.
        Task.Run(Async Function()
                     Await MyService.SpeciaUpload_UploadDocumentPartAsync(id, chunk, firstPart, lastPart)
                 End Function).Wait()
    End Sub
End Class
