Imports System.ComponentModel
Imports System.Windows.Forms
Imports SelnoTix.Legacy
Imports SelnoTix.Utility.ASErrorHandling
Imports SelnoTix.VB.Tests.EROPSAlternatesTests
Imports SelnoTix.VB.Tests.SuitePrograms

Namespace TrayTests
    ' The tray as its Load leaves it (the application started on the installation the Fastrouting
    ' tests run on, its log file), in an application domain whose configuration points the control
    ' panel service at a stand-in back-end of its own, as the tray's .exe.config does; the menu's
    ' entries are called as its clicks call them. The installation has no PPS programs in its PPS8
    ' folder (beside the test host), so each start stops at the missing program.
    Public Class TrayRunner
        Inherits MarshalByRefObject

        Private m_Tray As PPS32.TrayForm
        Private ReadOnly m_Log As String = Path.Combine(Path.GetTempPath(), "p067-" & Guid.NewGuid().ToString("N") & ".log")

        Public Sub Start()
            ValneMexTests.Display.Ensure()
            ASConfiguration.EApplication.StartApplication(SelnoTix.Domain.ManagerFactory.MManagerFactory.Instance)
            EApplicationAccessor.SetApplicationInstance(ASConfiguration.EApplication.Instance)
            ASLogManager.Instance.UseFileLog(m_Log, "All", "%message%newline")
            m_Tray = New PPS32.TrayForm()
        End Sub

        ' The entries the tray menu shows as it opens.
        Public Function MenuOnOpening() As String()
            Dim menu = CType(m_Tray.GetType().GetProperty("ContextMenuStrip1", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(m_Tray), ContextMenuStrip)
            m_Tray.GetType().GetMethod("ContextMenuStrip1_Opening", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(m_Tray, {menu, New CancelEventArgs()})
            Return menu.Items.Cast(Of ToolStripItem)().Where(Function(i) i.Available AndAlso TypeOf i Is ToolStripMenuItem).Select(Function(i) i.Text).ToArray()
        End Function

        ' Runs the entry with the messages answered as given (the button's text), and gives the
        ' messages shown and the tray's log.
        Public Function Click(ByVal entry As String, ByVal answer As String) As String()
            Using messages As New Dialogs(Function(d)
                                              Dialogs.Press(d, answer)
                                              Return True
                                          End Function)
                Select Case entry
                    Case "PPS" : m_Tray.EventPPS(m_Tray, EventArgs.Empty)
                    Case "PriceCalc" : m_Tray.StartPPSPriceCalc(PPS2CBSettings.GetCurrentUser())
                    Case "Settings" : m_Tray.EventControlPanelSettings(m_Tray, EventArgs.Empty)
                    Case "CrewBriefing" : m_Tray.LaunchCrewbriefing(PPS2CBSettings.GetCurrentUser())
                    Case "Exit" : m_Tray.EventExit(m_Tray, EventArgs.Empty)
                    Case "DoubleClick" : m_Tray.GetType().GetMethod("PPSTrayIcon_DoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(m_Tray, {m_Tray, EventArgs.Empty})
                End Select
                Return messages.Seen.Concat(If(File.Exists(m_Log), File.ReadAllLines(m_Log), {})).ToArray()
            End Using
        End Function
    End Class

    <Collection(FastroutingSharedData.InstalledSuite.Name)>
    Public Class TrayMenuTests
        Implements IClassFixture(Of BackEnd)

        Private Shared s_Tray As TrayRunner
        Private ReadOnly StandIn As BackEnd

        Public Sub New(ByVal backEnd As BackEnd)
            StandIn = backEnd
        End Sub

        Private Function Tray() As TrayRunner
            If s_Tray Is Nothing Then
                Dim bin = Path.GetDirectoryName(GetType(TrayRunner).Assembly.Location)
                Dim config = Path.Combine(Path.GetTempPath(), "p067-" & Guid.NewGuid().ToString("N") & ".config")
                File.WriteAllText(config, "<configuration><appSettings><add key=""ControlPanelServiceEndpointAddress"" value=""" & StandIn.Url("ControlPanelService") & """/></appSettings></configuration>")
                Dim domain = AppDomain.CreateDomain("PPS32Tray", Nothing, New AppDomainSetup With {.ApplicationBase = bin, .ConfigurationFile = config})
                s_Tray = CType(domain.CreateInstanceAndUnwrap(GetType(TrayRunner).Assembly.FullName, GetType(TrayRunner).FullName), TrayRunner)
                OnlineSpecifyAptsTests.TimeBoxed(Sub(replies, errors) s_Tray.Start())
            End If
            Return s_Tray
        End Function

        Private Function Click(ByVal entry As String, Optional ByVal answer As String = "OK") As String()
            Dim seen As String() = Nothing
            Dim tray = Me.Tray()
            OnlineSpecifyAptsTests.TimeBoxed(Sub(replies, errors) seen = tray.Click(entry, answer))
            Return seen
        End Function

        ' Opening the menu shows the crew briefing and the settings entries and the exit; the PPS
        ' main program, price calc and live update entries stay out while their programs are not
        ' installed.
        <Fact>
        Public Sub MenuShowsTheInstalledEntries()
            Dim entries As String() = Nothing
            Dim tray = Me.Tray()
            ' The installation's (empty) PPS Console folder, where price calc would be.
            Dim console = Path.Combine(Path.GetDirectoryName(GetType(TrayRunner).Assembly.Location), "PPS Console")
            Directory.CreateDirectory(console)
            Try
                OnlineSpecifyAptsTests.TimeBoxed(Sub(replies, errors) entries = tray.MenuOnOpening())
            Finally
                Directory.Delete(console)
            End Try

            Assert.Contains("CrewBriefing", entries)
            Assert.Contains("Settings", entries)
            Assert.Contains("Exit", entries)
            Assert.DoesNotContain("PPS Main Program", entries)
            Assert.DoesNotContain("PPS Price Calc", entries)
            Assert.DoesNotContain("PPS LiveUpdate", entries)
        End Sub

        ' The PPS main program, not installed, is told of in the tray's balloon, which the
        ' log keeps.
        <Fact>
        Public Sub MissingFlightPlanningSystemIsNotified()
            Assert.Contains("Notify Error PPS FlightPlanningSystem not found Error", Click("PPS"))
        End Sub

        ' With their programs in the PPS8 program folder, the PPS main program and the settings
        ' entries start them there, in that folder (the test's programs write where they run).
        <Fact>
        Public Sub EntriesStartTheirProgramsInTheirFolder()
            Dim folder = Path.Combine(Path.GetDirectoryName(GetType(TrayRunner).Assembly.Location), "PPS8")
            Dim programs = {"FlightPlanningSystem.exe", "PPSControlPanelSettings.exe"}
            Directory.CreateDirectory(folder)
            Try
                For Each program In programs
                    File.WriteAllText(Path.Combine(folder, program), "#!/bin/sh" & vbLf & "pwd > '" & Path.Combine(folder, program) & ".started'" & vbLf)
                    Process.Start("chmod", "+x """ & Path.Combine(folder, program) & """").WaitForExit()
                Next
                Click("PPS")
                Click("Settings")
                Dim until = Date.Now.AddSeconds(10)
                While programs.Any(Function(p) Not File.Exists(Path.Combine(folder, p & ".started"))) AndAlso Date.Now < until
                    Threading.Thread.Sleep(100)
                End While
                For Each program In programs
                    Assert.True(File.Exists(Path.Combine(folder, program & ".started")), program & " was not started")
                    Assert.Equal(folder, File.ReadAllText(Path.Combine(folder, program & ".started")).Trim())
                Next
            Finally
                Directory.Delete(folder, True)
            End Try
        End Sub

        ' The CrewBriefing entry starts the link that the control panel service gives for the current user.
        ' Mono starts no browser for a URL (README), so the test's back-end gives as the link a program of the
        ' test's, named for the user, that marks that it was started.
        <Fact>
        Public Sub CrewBriefingStartsTheUsersLink()
            StandIn.AddUser("LONanna", "pw", "London Air", "Lena", "Olsen", "false", "true", "Ops")
            Dim browser = Directory.CreateDirectory(Path.Combine(StandIn.DataFolder, "browser")).FullName
            Dim opened = Path.Combine(browser, "opened")
            File.WriteAllText(Path.Combine(browser, "LONanna"), "#!/bin/sh" & vbLf & "touch '" & opened & "'" & vbLf)
            Process.Start("chmod", "+x """ & Path.Combine(browser, "LONanna") & """").WaitForExit()
            Dim links = Path.Combine(StandIn.DataFolder, "links.txt")
            File.WriteAllText(links, File.ReadAllText(links).Replace("https://crewbriefing.invalid/flights?user={user}", browser & "/{user}"))

            Click("CrewBriefing")
            Dim until = Date.Now.AddSeconds(10)
            While Not File.Exists(opened) AndAlso Date.Now < until
                Threading.Thread.Sleep(100)
            End While
            Assert.True(File.Exists(opened), "the user's crew briefing link was not started")
        End Sub

        ' Price calc for the user stops at its missing program, which the balloon tells.
        <Fact>
        Public Sub MissingPriceCalcIsNotified()
            Assert.Contains(Click("PriceCalc"), Function(line) line.StartsWith("Notify Error running PPS Program"))
        End Sub

        ' The control panel settings program, missing, is told in a message.
        <Fact>
        Public Sub MissingSettingsProgramIsReported()
            Assert.Contains(Click("Settings"), Function(line) line.StartsWith("Unable to run the SELNOTIX Control Panel Settings program.: Unable to start PPSControlPanelSettings program"))
        End Sub

        ' Exit asks first; answered No, the tray goes on; a double click on the icon tells how to
        ' open the menu.
        <Fact>
        Public Sub ExitAsksFirst()
            Assert.Contains("SELNOTIX PPS Windows Components.: Are you sure you want to exit?", Click("Exit", "No"))
            Assert.Contains("Notify Right click for menu. Please right-click to open the PPS Tray menu. Info", Click("DoubleClick"))
        End Sub
    End Class
End Namespace
