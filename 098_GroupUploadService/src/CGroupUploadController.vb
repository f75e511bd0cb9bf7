' Runs the per-account group upload: for each account in the settings it copies the account folder
' to a temp folder, checks whether anything changed against the last zip, rebuilds and verifies
' the zip, then hands it to an uploader. ProcessGroupAccounts calls InitCompressing and then
' TryToUpload, and an EGroupZip carries each account's paths and flags between those steps.
' InfoController and GroupLocation must be set before it runs, because every step logs through the
' first and builds paths from the second. m_success is shared state: it is reset for each account
' and read after the upload to choose the reported outcome.
Imports System.IO
Imports System.Reflection
Imports Xceed.Compression
Imports Xceed.FileSystem
Imports Xceed.Zip
Imports SelnoTix.Utility.ASErrorHandling
Imports SelnoTix.Utility.ASIoUtility
Imports System.Text
Imports System.ComponentModel
Imports System.Collections.ObjectModel

Public Class CGroupUploadController


    ''' <summary>
    ''' AddFilesToZip passes this instance to the Xceed copy into the archive, so compression
    ''' progress events are raised through it.
    ''' </summary>
    Public WithEvents Events As New Xceed.Zip.ZipEvents
    ''' <summary>
    ''' A new GroupUploader replaces this for each upload, and that uploader is given this
    ''' controller.
    ''' </summary>
    Private WithEvents m_uploader As IGroupUploader

    Private m_groupLocation As GroupLocation
    Private m_infoController As CGroupUploadInfoController
    ''' <summary>
    ''' Every archive that AddFilesToZip builds uses this compression method.
    ''' </summary>
    Private m_method As CompressionMethod = CompressionMethod.Deflated
    Private m_logger As ASLog = ASLogManager.Instance.GetLogger(Me.GetType())
    ''' <summary>
    ''' Set back to True at the start of each account. TryToUpload clears it when the zip is not
    ''' ready, and the Success setter lets other code holding this controller clear it too.
    ''' </summary>
    Private m_success As Boolean = True

#Region " Properties "
    Friend Property InfoController As CGroupUploadInfoController
        Get
            Return m_infoController
        End Get
        Set(ByVal value As CGroupUploadInfoController)
            m_infoController = value
        End Set
    End Property

    Friend Property GroupLocation As GroupLocation
        Get
            Return m_groupLocation
        End Get
        Set(ByVal value As GroupLocation)
            m_groupLocation = value
        End Set
    End Property

    Friend Property Success As Boolean
        Get
            Return m_success
        End Get
        Set(ByVal value As Boolean)
            m_success = value
        End Set
    End Property
#End Region

    Friend Sub ProcessGroupAccounts()

        Try
            Dim processor As New SettingProcessor(Me)
            Dim settings As GroupSettings = processor.GetSettings
            ' With no included accounts the method returns without logging anything.
            If settings.GroupInclude.Count <= 0 Then
                Exit Sub
            End If

            For Each account In settings.GroupInclude
                ' Reset for each account so that one account's failure does not mark the next one
                ' as failed.
                m_success = True
                Dim groupZip As New EGroupZip(account, m_groupLocation)
                m_infoController.ProcessInfo("Processing " & groupZip.AccountID, "", m_logger)


                ' Order matters: InitCompressing sets ReadyToBeUploaded, and both TryToUpload and
                ' the report below read it.
                groupZip = InitCompressing(groupZip)
                TryToUpload(groupZip)

                ' Only a zip that was rebuilt and verified reaches the success or failure report.
                ' An unchanged account, or one whose new zip failed verification, is reported as
                ' not requiring upload.
                If groupZip.ReadyToBeUploaded Then
                    If m_success Then
                        m_infoController.ProcessInfo(groupZip.AccountID & " Group data uploaded", "Success", m_logger)
                    Else
                        m_infoController.ProcessError(groupZip.AccountID & " Group data upload failed", "Please view log for details", m_logger, Nothing)
                    End If
                Else
                    m_infoController.ProcessInfo(groupZip.AccountID & " Group upload not required", "End processing " & groupZip.AccountID, m_logger)
                End If
            Next

        Catch ex As Exception
            ' The Try wraps the whole loop, so any exception stops the remaining accounts; it is
            ' logged under this method's name.
            m_infoController.ProcessError(" Error in: " & MethodBase.GetCurrentMethod().Name, "", m_logger, ex)
        End Try


    End Sub

    ''' <summary>
    ''' Uploads only a zip marked ready. Otherwise it clears m_success, which ProcessGroupAccounts
    ''' reads only for ready zips.
    ''' </summary>
    Private Sub TryToUpload(groupZip As EGroupZip)
        If groupZip.ReadyToBeUploaded Then
            m_uploader = New GroupUploader(Me)
            m_uploader.FileToUploadPath = groupZip.NewZipFilePath
            ' Every ".zip" occurrence is removed, so a ZipFileName of "A1.zip" gives the remote
            ' name "A1".
            m_uploader.RemoteFileName = groupZip.ZipFileName.Replace(".zip", "")
            m_uploader.UploadToWeb()
        Else
            m_success = False
        End If
    End Sub

    ''' <summary>
    ''' Builds the temp copy while holding the edit lock. Only if that copy differs from the
    ''' existing zip does it rebuild the zip and check it. The lock is released before comparing and
    ''' compressing, so those steps work only on the temp copy.
    ''' </summary>
    Private Function InitCompressing(groupZip As EGroupZip) As EGroupZip


        Xceed.Zip.Licenser.LicenseKey = "XCEED-LICENSE-KEY-PLACEHOLDER"

        'This locks the edit lock file to prevent updating while compressing
        ' Opened for writing too: Mono takes a file lock only on a stream that may write.
        Using editFile As New FileStream(m_groupLocation.EditLockFilePath, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None)
            ' FileShare.None makes the open exclusive. Lock covers the file's current length,
            ' which is zero when OpenOrCreate has just created it. Unlock uses the same range
            ' because the length does not change in between.
            editFile.Lock(0, editFile.Length)
            groupZip = AssembleFilesToBeUploaded(groupZip)
            editFile.Unlock(0, editFile.Length)
        End Using

        ' ShouldUpload has to run before AddFilesToZip. It compares the temp folder with the
        ' current zip at NewZipFilePath, which AddFilesToZip then moves aside and recreates.
        If ShouldUpload(groupZip) Then
            groupZip.ShouldBeUploaded = True
            AddFilesToZip(groupZip)
            ' Checks the freshly written zip against the same temp folder.
            groupZip.ReadyToBeUploaded = ReadyToUpload(groupZip)
        End If

        Return groupZip
    End Function

    ''' <summary>
    ''' Produces the folder {AccountID}Temp under the group folder: a full copy of the account
    ''' folder, cut down to the included top-level folders, with group.info added.
    ''' </summary>
    Private Function AssembleFilesToBeUploaded(groupZip As EGroupZip) As EGroupZip

        Dim TempDir As New ASDirectory(m_groupLocation.GroupFolder, groupZip.AccountID & "Temp", False)
        ' A temp folder left by an earlier run is removed so that stale files cannot reach the
        ' comparison or the zip.
        If TempDir.Exists Then
            TempDir.DirectoryInfo.Delete(True)
        End If
        TempDir = New ASDirectory(m_groupLocation.GroupFolder, groupZip.AccountID & "Temp", True)
        groupZip.TempDir = TempDir
        My.Computer.FileSystem.CopyDirectory(groupZip.AccountDir.Name, TempDir.Name)

        ' Only top-level folders are filtered. Files lying directly in the temp folder, and
        ' everything inside a kept folder, stay.
        If Not groupZip.IncludeAll Then
            Dim Alldirectories = My.Computer.FileSystem.GetDirectories(TempDir.Name)
            Dim keepDirectories As ASDirectory
            If Alldirectories.Count > 0 Then

                Dim dirList As New List(Of String)
                For Each item As String In groupZip.IncludeFolders
                    Dim dir As New ASDirectory(groupZip.AccountDir, item, False)
                    keepDirectories = New ASDirectory(TempDir, item, False)
                    ' Matching uses the exact path string under the temp folder. For example,
                    ' IncludeFolders {"In"} keeps the In folder and deletes a sibling Out folder.
                    dirList.Add(keepDirectories.Name)
                Next

                For i = 0 To Alldirectories.Count - 1
                    If Not dirList.Contains(Alldirectories(i)) Then
                        My.Computer.FileSystem.DeleteDirectory(Alldirectories(i), FileIO.DeleteDirectoryOption.DeleteAllContents)
                    End If
                Next
            End If
        End If


        ' Adds metadata file to temp dir
        groupZip.MetadataFile = New EGroupMetaData(groupZip)
        ' Written after filtering, so group.info lists only the files that remain.
        groupZip.MetadataFile.CreateMetadataFile()
        Return groupZip
    End Function

    ''' <summary>
    ''' Moves an existing new zip to the old zip path, replacing any earlier old zip, then creates
    ''' an empty new zip and compresses the whole temp folder into it. Afterwards NewZipFilePath
    ''' holds the fresh archive, and OldZipFilePath holds the previous one if there was one.
    ''' </summary>
    Friend Sub AddFilesToZip(groupZip As EGroupZip)


        Dim AccountZip As DiskFile = New DiskFile(CStr(groupZip.NewZipFilePath))
        Dim OldZipFile As DiskFile = New DiskFile(CStr(groupZip.OldZipFilePath))

        If Not AccountZip.Exists Then
            'if the new zip file does not exist, create it
            AccountZip.Create()
        Else
            If Not OldZipFile.Exists Then
                'if the old zip file does not exist, create it
                OldZipFile.Create()
            Else
                OldZipFile.Delete()
                OldZipFile.Create()
            End If
            'else, delete old, copy old zip to new, delete new, create new
            AccountZip.CopyTo(OldZipFile, True)
            AccountZip.Delete()
            AccountZip.Create()
        End If

        Dim creatingZip As New ZipArchive(AccountZip)

        creatingZip.DefaultCompressionMethod = m_method
        creatingZip.DefaultEncryptionPassword = ""
        ' With spanning off, the archive stays a single file.
        creatingZip.AllowSpanning = False

        ' Add the whole directory tree to the archive
        Dim tempFolder As New Xceed.FileSystem.DiskFolder(groupZip.TempDir.Name)
        ' Copies recursively into the archive root, without replacing existing entries and with no
        ' filter. Progress goes out through Events, with "Compressing..." as the user data.
        tempFolder.CopyFilesTo(Events, "Compressing...", creatingZip, True, False, Nothing)

    End Sub

    ''' <summary>
    ''' Returns True when the temp folder differs from the current zip: the zip is missing, a file
    ''' present in both has a different CRC, or the file counts differ once group.info is left out
    ''' on both sides.
    ''' </summary>
    Private Function ShouldUpload(groupZip As EGroupZip) As Boolean

        Dim needsUpdating As Boolean
        Dim zipFileName As String = groupZip.NewZipFilePath
        Dim tempDirPath As String = groupZip.TempDir.Name
        needsUpdating = False

        Dim oldZipContents As New List(Of QuickZipItem)
        Dim AllTempFiles As New List(Of ASFileName)

        'Deal with non-existing zots.
        If Not File.Exists(zipFileName) Then
            needsUpdating = True
            Return needsUpdating
        End If

        oldZipContents = QuickZip.GetZipContents(zipFileName, "*").ToList()

        ' Removes only the first entry whose name contains group.info. Exit For also stops the
        ' index from running past the shortened list.
        For i As Integer = 0 To oldZipContents.Count - 1

            If oldZipContents(i).Name.Contains("group.info") Then
                oldZipContents.RemoveAt(i)
                Exit For
            End If

        Next

        Dim tempFileNames As ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(tempDirPath, FileIO.SearchOption.SearchAllSubDirectories)

        For Each tempFile In tempFileNames
            ' group.info is left out here, as it was from the zip list, so the counts below
            ' compare data files only.
            If Not tempFile.Contains("group.info") Then
                AllTempFiles.Add(New ASFileName(tempFile))
            End If
        Next

        ' Pairs each temp file with the zip entry whose FullName equals the file's path relative
        ' to the temp folder, and keeps pairs whose CRC (parsed from hex) differs. Temp files with
        ' no matching entry drop out of the join, so added or removed files are caught only by the
        ' count check below. The query is deferred, so Count and the loop below each run it again
        ' and recompute the CRCs.
        Dim joinedFiles = From Item In AllTempFiles Join QZip In oldZipContents On Item.GetRelativePath(groupZip.TempDir.Path) Equals QZip.FullName
                                Where Integer.Parse(Item.CalculateCRCCode(), Globalization.NumberStyles.HexNumber) <> QZip.Crc32 AndAlso QZip.Name.Contains("group.info") = False
                                Select Item

        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("Checking for any changes ...")
        sb.AppendLine("The number of files in the Temp folder: " & AllTempFiles.Count)
        sb.AppendLine("The number of files in the old zip file: " & oldZipContents.Count)

        If joinedFiles.Count > 0 Then
            'We already have different CRCs but just for formating purposes.
            sb.AppendLine("The following files are different: ")
            needsUpdating = True
            For Each item In joinedFiles
                sb.Append(item.Path & ":" & vbTab & Integer.Parse(item.CalculateCRCCode(), Globalization.NumberStyles.HexNumber) & vbNewLine)
            Next
        Else
            sb.Append("All the files are identical ")
        End If

        ' For example, 6 temp files against 5 zip entries needs an update even when every matched
        ' CRC is equal.
        If AllTempFiles.Count <> oldZipContents.Count Then
            needsUpdating = True
        End If

        m_infoController.ProcessInfo(sb.ToString(), "", m_logger)

        Return needsUpdating


    End Function

    ''' <summary>
    ''' Checks the new zip that AddFilesToZip has just written. It returns True when every temp file
    ''' that has an entry with the same relative path also has the same CRC, and False when the zip
    ''' file is missing.
    ''' </summary>
    Private Function ReadyToUpload(groupZip As EGroupZip) As Boolean

        Dim readyToBeUploaded As Boolean
        Dim newZipFileName As String = groupZip.NewZipFilePath
        Dim TempDirPath As String = groupZip.TempDir.Name
        readyToBeUploaded = False

        Dim oldZipContents As New List(Of QuickZipItem)
        Dim AllTempFiles As New List(Of ASFileName)

        'Nothing to test here when the zip does not exist - means there is an error somewhere.
        If Not File.Exists(newZipFileName) Then
            readyToBeUploaded = False
            Return readyToBeUploaded
        End If

        oldZipContents = QuickZip.GetZipContents(newZipFileName, "*").ToList()

        Dim TempFileNames As ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(TempDirPath, FileIO.SearchOption.SearchAllSubDirectories)

        For Each tempFile In TempFileNames
            If Not tempFile.Contains("group.info") Then
                AllTempFiles.Add(New ASFileName(tempFile))
            End If
        Next

        Dim joinedFiles = From Item In AllTempFiles Join QZip In oldZipContents On Item.GetRelativePath(groupZip.TempDir.Path) Equals QZip.FullName
                                Where Integer.Parse(Item.CalculateCRCCode(), Globalization.NumberStyles.HexNumber) <> QZip.Crc32 AndAlso QZip.Name.Contains("group.info") = False
                                Select Item

        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("Testing compression...")
        If joinedFiles.Count > 0 Then
            'We already have different CRCs but just for formating purposes.
            sb.AppendLine("The following files are different: ")
            For Each item In joinedFiles
                sb.Append(item.Path & ":" & vbTab & Integer.Parse(item.CalculateCRCCode(), Globalization.NumberStyles.HexNumber) & vbNewLine)
            Next
            sb.Append("Compression failed")
            readyToBeUploaded = False

        Else
            sb.Append("Compression succeeded")
            readyToBeUploaded = True
        End If


        m_infoController.ProcessInfo(sb.ToString(), "", m_logger)
        Return readyToBeUploaded
    End Function

    Private Function GetFileProcessName(ByVal filePath As String) As String
        Dim aProcessArray As Process() = Process.GetProcesses()
        Dim aFileName As String = Path.GetFileName(filePath)
        Dim aModule As ProcessModule()
        Dim aMainProcess As Process

        Dim aProcessName As String = String.Empty
        For Each aMainProcess In aProcessArray

            If aMainProcess.MainWindowHandle <> New IntPtr(0) Then
                If Not aMainProcess.HasExited Then
                    aModule = New ProcessModule(0 To aMainProcess.Modules.Count - 1) {}
                    For Each ProcessModule As ProcessModule In aMainProcess.Modules
                        If ProcessModule.ModuleName = aFileName Then
                            aProcessName = aMainProcess.ProcessName
                        End If
                    Next
                End If
            End If
        Next
        Return aProcessName
    End Function

End Class
