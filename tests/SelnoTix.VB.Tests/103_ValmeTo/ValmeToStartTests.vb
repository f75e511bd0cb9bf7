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

        ' Start-up up to the licence refusal: the user of the ini file is found among the installed
        ' users and the program goes online; the licence server refuses the account's codes, so the
        ' AMEXSY subscription is blocked and the monitor is not loaded.
        <Fact>
        Public Sub StartWithTheIniUserStopsAtTheLicenceRefusal()
            Using program = New ProgramRun("103_ValmeTo", "ValmeTo.exe", StandIn.Endpoints("ControlPanelService", "CrewBriefingUserService", "AMEXSYService", "CustomerCodeService"))
                Dim installation As New PpsInstallation(program, "secret1")
                Dim ini = Path.Combine(program.Folder, "AMEXSY.ini")
                File.WriteAllLines(ini, {"USER;pilot1"})
                Dim windows = program.WindowsAfter("""" & ini & """", """Access blocked""")
                Assert.Contains("""Access blocked""", windows)
                Assert.DoesNotContain("""AMEXSY - ", windows)
                Dim log = File.ReadAllText(Directory.GetFiles(program.Folder, "AMEXSY.log", SearchOption.AllDirectories).Single())
                Assert.Contains("User is found in inifile", log)
            End Using
        End Sub
    End Class
End Namespace
