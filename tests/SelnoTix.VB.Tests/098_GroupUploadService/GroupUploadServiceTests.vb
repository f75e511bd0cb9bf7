Imports System.Threading
Imports SelnoTix.VB.Tests.SuitePrograms
Imports Xceed.Zip

Namespace GroupUploadServiceTests
    ' GroupUploadService.exe run by mono-service, as installed: the share folder and the upload
    ' interval in HKLM (a registry store of the test's own), its work folder under TMPDIR, and the
    ' control panel service of the stand-in, which keeps each upload it received.
    <Collection("SuitePrograms")>
    Public Class GroupUploadServiceTests
        Implements IClassFixture(Of BackEnd), IDisposable

        Private ReadOnly StandIn As BackEnd
        Private ReadOnly m_Run As ProgramRun
        Private ReadOnly m_Share As String
        Private ReadOnly m_Account As String = "Q" & Guid.NewGuid().ToString("N").Substring(0, 2).ToUpperInvariant()

        Public Sub New(ByVal backEnd As BackEnd)
            StandIn = backEnd
            m_Run = New ProgramRun("098_GroupUploadService", "GroupUploadService.exe", "ControlPanelServiceEndpointAddress", StandIn.Url("ControlPanelService"))
            m_Share = Path.Combine(m_Run.Folder, "share")
            For Each file In {"Assets\a.dat", "Configuration\c.xml", "GIS\g.txt", "Other\o.txt", "r.txt"}
                Dim full = Path.Combine(m_Share, m_Account, file.Replace("\", Path.DirectorySeparatorChar))
                Directory.CreateDirectory(Path.GetDirectoryName(full))
                IO.File.WriteAllText(full, file & " of " & m_Account)
            Next
            ProgramRun.WriteRegistryKey(Path.Combine(m_Run.Folder, "registry", "LocalMachine"), "SOFTWARE\SELNOTIX\PPS8\CurrentVersion\Common\InstallRoot",
                                        "SharedDataPath", m_Share, "GroupUploadInterval", "60")
            Directory.CreateDirectory(Path.Combine(m_Run.Folder, "tmp"))
            m_Run.Environment("MONO_REGISTRY_PATH") = Path.Combine(m_Run.Folder, "registry")
            m_Run.Environment("TMPDIR") = Path.Combine(m_Run.Folder, "tmp")
        End Sub

        Private ReadOnly Property Upload As String
            Get
                Return StandIn.Record("upload_" & m_Account & "PPS8Group")
            End Get
        End Property

        Private ReadOnly Property Log As String
            Get
                Dim logs = Path.Combine(m_Run.Folder, "tmp", "SELNOTIX", "Group", "Log")
                Return If(Directory.Exists(logs), String.Join("", Directory.GetFiles(logs).Select(Function(f) IO.File.ReadAllText(f))), "")
            End Get
        End Property

        ' Starts the service, waits for the end of its first session and stops it.
        Private Sub RunOneSession()
            Dim sessions = Log.Split({"End session"}, StringSplitOptions.None).Length
            Dim lockFile = Path.Combine(m_Run.Folder, "service.lock")
            Using service = m_Run.Start("mono-service", String.Format("""-l:{0}"" ""-d:{1}"" ""{2}""", lockFile, m_Run.Folder, m_Run.Exe))
                Try
                    For i = 1 To 600
                        If Log.Split({"End session"}, StringSplitOptions.None).Length > sessions Then Exit For
                        Thread.Sleep(100)
                    Next
                    Assert.True(Log.Split({"End session"}, StringSplitOptions.None).Length > sessions, "no session ended: " & Log)
                    Process.Start("kill", "-TERM " & IO.File.ReadAllText(lockFile).Trim()).WaitForExit()
                    Assert.True(service.WaitForExit(30000), "the service did not stop")
                Finally
                    If Not service.HasExited Then service.Kill()
                End Try
            End Using
        End Sub

        Private Function Entries() As String()
            Assert.True(IO.File.Exists(Upload), "nothing was uploaded: " & Log)
            Return QuickZip.GetZipContents(Upload, "*").Select(Function(i) i.FullName.Replace(Path.DirectorySeparatorChar, "/"c)).OrderBy(Function(n) n, StringComparer.Ordinal).ToArray()
        End Function

        ' The first session finds the share in the registry, writes the
        ' default group settings (every three-letter account folder, all of it), stages the
        ' account with its info file, zips it and uploads the zip in parts; each step is logged.
        <Fact>
        Public Sub FirstSessionUploadsEachAccountWhole()
            RunOneSession()

            Assert.Equal({"Assets/a.dat", "Configuration/c.xml", "GIS/g.txt", "Other/o.txt", m_Account & "group.info", "r.txt"}, Entries())
            Dim settings = IO.File.ReadAllText(Path.Combine(m_Share, "System", "Group", "GroupSettings.xml"))
            Assert.Contains("<AccountID>" & m_Account & "</AccountID>", settings)
            Assert.Contains(m_Account & " Group data uploaded", Log)
        End Sub

        ' An account limited to some folders keeps only those (and its own files); a
        ' session whose staged files match the archive kept from the session before uploads
        ' nothing, and a changed file is uploaded again.
        <Fact>
        Public Sub ChosenFoldersAreUploadedOnlyWhenChanged()
            Directory.CreateDirectory(Path.Combine(m_Share, "System", "Group"))
            IO.File.WriteAllText(Path.Combine(m_Share, "System", "Group", "GroupSettings.xml"),
                                 "<GroupSettings><GroupInclude><IncludeAccount><AccountID>" & m_Account & "</AccountID><IncludeAllInRootFolder>false</IncludeAllInRootFolder>" &
                                 "<IncludeSubfolders><string>Assets</string><string>GIS</string></IncludeSubfolders></IncludeAccount></GroupInclude></GroupSettings>")
            RunOneSession()
            Assert.Equal({"Assets/a.dat", "GIS/g.txt", m_Account & "group.info", "r.txt"}, Entries())

            RunOneSession()
            Dim uploaded = IO.File.GetLastWriteTimeUtc(Upload)
            RunOneSession()
            Assert.Contains(m_Account & " Group upload not required", Log)
            Assert.Equal(uploaded, IO.File.GetLastWriteTimeUtc(Upload))

            IO.File.WriteAllText(Path.Combine(m_Share, m_Account, "GIS", "g.txt"), "changed")
            RunOneSession()
            Assert.True(IO.File.GetLastWriteTimeUtc(Upload) > uploaded)
        End Sub

        ' A changed file whose name holds a brace is found changed against the archive kept
        ' from the session before, and uploaded again.
        <Fact>
        Public Sub ChangedFileWithABraceInItsNameIsUploaded()
            Dim braced = Path.Combine(m_Share, m_Account, "GIS", "g{1}.txt")
            IO.File.WriteAllText(braced, "first")
            RunOneSession()
            RunOneSession()
            Dim uploaded = IO.File.GetLastWriteTimeUtc(Upload)
            IO.File.WriteAllText(braced, "changed")
            RunOneSession()
            Assert.True(IO.File.GetLastWriteTimeUtc(Upload) > uploaded, Log)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            m_Run.Dispose()
        End Sub
    End Class
End Namespace
