Imports SelnoTix.VB.Tests.SuitePrograms

Namespace ValmeToTests
    ' ValmeTo.exe as the shell starts it, with an AMEXSY.ini naming the user, on an installation of
    ' its own under Xvfb; after 25 seconds the window titles on the display are listed (xwininfo)
    ' and the program is stopped.
    <Collection("SuitePrograms")>
    Public Class ValmeToStartTests
        Implements IClassFixture(Of BackEnd)

        Private ReadOnly StandIn As BackEnd

        Public Sub New(ByVal backEnd As BackEnd)
            StandIn = backEnd
        End Sub

        ' J1 up to the licence refusal: the user of the ini file is found among the installed
        ' users and the program goes online; the licence server refuses the account's codes, so the
        ' AMEXSY subscription is blocked and the monitor is not loaded.
        <Fact>
        Public Sub StartWithTheIniUserStopsAtTheLicenceRefusal()
            Dim settings As New List(Of String)
            For Each service In {"ControlPanelService", "CrewBriefingUserService", "AMEXSYService", "CustomerCodeService"}
                settings.AddRange({service & "EndpointAddress", StandIn.Url(service)})
            Next
            Using program = New ProgramRun("103_ValmeTo", "ValmeTo.exe", settings.ToArray())
                Dim installation As New PpsInstallation(program, "secret1")
                Dim ini = Path.Combine(program.Folder, "AMEXSY.ini")
                File.WriteAllLines(ini, {"USER;pilot1"})
                Dim script = String.Format("mono ""{0}"" ""{1}"" & sleep 25; xwininfo -root -tree > windows.txt; kill $!", program.Exe, ini)
                Using p = program.Start("xvfb-run", "-a sh -c '" & script & "'")
                    Assert.True(p.WaitForExit(90000), "ValmeTo was not stopped")
                End Using

                Dim windows = program.Text("windows.txt")
                Assert.Contains("""Access blocked""", windows)
                Assert.DoesNotContain("""AMEXSY - ", windows)
                Dim log = File.ReadAllText(Directory.GetFiles(program.Folder, "AMEXSY.log", SearchOption.AllDirectories).Single())
                Assert.Contains("User is found in inifile", log)
            End Using
        End Sub
    End Class
End Namespace
