Imports SelnoTix.VB.Tests.SuitePrograms
Imports Xceed.Zip

Namespace GroupUploadTests
    ' GroupUpload.exe as the tray starts it, under Xvfb: it asks the stand-in's control panel for
    ' the group of the installation's user, zips the chosen asset files with the info file and
    ' uploads the zip in parts, which the stand-in joins again.
    <Collection("SuitePrograms")>
    Public Class GroupUploadTests
        Implements IClassFixture(Of BackEnd)

        Private ReadOnly StandIn As BackEnd

        Public Sub New(ByVal backEnd As BackEnd)
            StandIn = backEnd
        End Sub

        Private Function Run(ByVal password As String, ByVal prepare As Action(Of PpsInstallation)) As String
            Using program = New ProgramRun("066_GroupUpload", "GroupUpload.exe", "ControlPanelServiceEndpointAddress", StandIn.Url("ControlPanelService"))
                Dim installation As New PpsInstallation(program, password)
                prepare(installation)
                Using p = program.Start("xvfb-run", "-a mono """ & program.Exe & """")
                    Assert.True(p.WaitForExit(90000), "GroupUpload did not end")
                End Using
                Dim log = Path.Combine(installation.TrayLogDir, "GroupUpload.txt")
                Return If(File.Exists(log), File.ReadAllText(log), "")
            End Using
        End Function

        Private ReadOnly Property Upload As String
            Get
                Return StandIn.Record("upload_OPSGROUP")
            End Get
        End Property

        ' The group's selection less its exclusions, and the workstation's info
        ' file, are zipped and sent in Base64 parts of 8000 characters under the group's file name;
        ' each step is logged as a success.
        <Fact>
        Public Sub GroupFilesAreZippedAndUploaded()
            Dim marker = Guid.NewGuid().ToString("N")
            Dim big = New String("x"c, 20000) & marker
            Dim log = Run("secret1", Sub(installation)
                                         File.WriteAllText(Path.Combine(installation.Assets, marker & ".dat"), big)
                                         File.WriteAllText(Path.Combine(installation.Assets, "route.xml"), "<route/>")
                                         File.WriteAllText(Path.Combine(installation.Assets, "secret1.xml"), "<no/>")
                                         File.WriteAllText(Path.Combine(installation.Assets, "notes.txt"), "no")
                                     End Sub)

            Assert.True(log.Contains("Success    Group file uploaded"), log)
            Assert.DoesNotContain("Error", log)
            Assert.Equal({"Group.nfo", "route.xml", marker & ".dat"}.OrderBy(Function(n) n, StringComparer.Ordinal), QuickZip.GetZipContents(Upload, "*").Select(Function(i) i.Name).OrderBy(Function(n) n, StringComparer.Ordinal).ToArray())
            Dim folder = Path.Combine(Path.GetTempPath(), "gu-" & marker)
            Try
                IO.Compression.ZipFile.ExtractToDirectory(Upload, folder)
                Assert.Equal(big, File.ReadAllText(Path.Combine(folder, marker & ".dat")))
                Dim info = File.ReadAllText(Path.Combine(folder, "Group.nfo"))
                Assert.Contains("Username:pilot1", info)
                Assert.Contains("PPSDir:", info)
            Finally
                Directory.Delete(folder, True)
            End Try
        End Sub

        ' A user the control panel refuses gets no group; the failure is logged and
        ' nothing is zipped.
        <Fact>
        Public Sub RefusedUserIsLoggedAsAnError()
            Dim log = Run("wrong", Sub(installation) File.WriteAllText(Path.Combine(installation.Assets, "a.dat"), "a"))

            Assert.Contains("Error      Calling GetGroupInfo failed", log)
            Assert.DoesNotContain("Group file uploaded", log)
        End Sub
    End Class
End Namespace
