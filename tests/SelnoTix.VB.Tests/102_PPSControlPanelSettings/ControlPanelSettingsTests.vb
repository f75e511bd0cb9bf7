Imports SelnoTix.VB.Tests.SuitePrograms

Namespace ControlPanelSettingsTests
    ' PPSControlPanelSettings.exe as the tray starts it, with the page to open as its argument, on an
    ' installation of its own under Xvfb with the stand-in back-end; after 25 seconds the window
    ' titles on the display are listed (xwininfo) and the program is stopped.
    <Collection("SuitePrograms")>
    Public Class ControlPanelSettingsTests
        Implements IClassFixture(Of BackEnd)

        Private ReadOnly StandIn As BackEnd

        Public Sub New(ByVal backEnd As BackEnd)
            StandIn = backEnd
        End Sub

        Private Function Run(ByVal page As String, ByVal shown As String) As String
            Using program = New ProgramRun("102_PPSControlPanelSettings", "PPSControlPanelSettings.exe", StandIn.Endpoints("ControlPanelService", "CrewBriefingUserService", "AMEXSYService", "CustomerCodeService"))
                Dim installation As New PpsInstallation(program, "secret1")
                Return program.WindowsAfter(page, shown)
            End Using
        End Function

        ' The page named on the command line (the credentials) opens inside the main
        ' window for the installation's user, online; no message is shown.
        <Fact>
        Public Sub CredentialsPageOpens()
            Dim windows = Run("CREDENTIALS", """Username""")

            Assert.Contains("""SELNOTIX Control Panel Settings - [CrewBriefing Credentials]""", windows)
            Assert.Contains("""Username""", windows)
            Assert.Contains("""PPS Path""", windows)
            Assert.DoesNotContain("must be", windows)
            Assert.DoesNotContain("not valid", windows)
        End Sub
    End Class
End Namespace
