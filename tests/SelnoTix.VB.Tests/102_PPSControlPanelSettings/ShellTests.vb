Imports System.Windows.Forms
Imports SelnoTix.VB.Tests.EROPSAlternatesTests
Imports SelnoTix.VB.Tests.SuitePrograms

Namespace ControlPanelSettingsTests
    ' The control panel settings' main window (Form1) shown on the test's display, in an application
    ' domain whose configuration points its services at a stand-in back-end of its own, as the
    ' program's .exe.config does, on the installation the Fastrouting tests run on (account London
    ' Air, user LONanna); its commands are clicked as the user clicks them. Its calls run without a
    ' synchronization context, as on the program's own start before its first form.
    Public Class ShellRunner
        Inherits MarshalByRefObject

        Private m_Shell As PPSControlPanelSettings.Form1

        Private Function Member(Of T)(ByVal name As String) As T
            Return OnlineSpecifyAptsTests.Member(Of T)(m_Shell, name)
        End Function

        Public Sub Start()
            ValneMexTests.Display.Ensure()
            WindowsFormsSynchronizationContext.AutoInstall = False
            Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
            m_Shell = New PPSControlPanelSettings.Form1()
            m_Shell.Show()
            Application.DoEvents()
        End Sub

        ' Clicks the item of the button bar that the page menu panel (UiMenu) shows, and gives the
        ' messages shown.
        Public Function ClickItem(ByVal key As String) As String()
            Using messages As New Dialogs()
                Dim bar = Member(Of Control)("UiMenu").Controls.Cast(Of Control)().SelectMany(Function(c) c.Controls.OfType(Of Janus.Windows.ButtonBar.ButtonBar)()).Single(Function(b) b.Visible)
                bar.PerformClick(bar.Groups.SelectMany(Function(g) g.Items).Single(Function(i) i.Key = key))
                Application.DoEvents()
                Return messages.Seen.ToArray()
            End Using
        End Function

        ' Clicks the button of the page that the main window shows and gives the messages shown,
        ' then "shown" or "hidden" for the page.
        Public Function ClickOnPage(ByVal button As String) As String()
            Using messages As New Dialogs()
                Dim page = m_Shell.MdiChildren.Last()
                OnlineSpecifyAptsTests.Member(Of Button)(page, button).PerformClick()
                Application.DoEvents()
                Return messages.Seen.Concat({If(page.Visible, "shown", "hidden")}).ToArray()
            End Using
        End Function
    End Class

    <Collection(FastroutingSharedData.InstalledSuite.Name)>
    Public Class ShellTests
        Implements IClassFixture(Of BackEnd)

        Private Shared s_Shell As ShellRunner
        Private ReadOnly StandIn As BackEnd

        Public Sub New(ByVal backEnd As BackEnd)
            StandIn = backEnd
            backEnd.AddUser("LONanna", "pw", "London Air", "Lena", "Olsen", "false", "true", "Ops")
        End Sub

        Private Function Shell() As ShellRunner
            If s_Shell Is Nothing Then
                Dim bin = Path.GetDirectoryName(GetType(ShellRunner).Assembly.Location)
                Dim config = Path.Combine(Path.GetTempPath(), "p102-" & Guid.NewGuid().ToString("N") & ".config")
                File.WriteAllText(config, "<configuration><appSettings>" & String.Join("", {"ControlPanelService", "CrewBriefingUserService", "AMEXSYService", "CustomerCodeService"}.Select(
                    Function(s) "<add key=""" & s & "EndpointAddress"" value=""" & StandIn.Url(s) & """/>")) & "</appSettings></configuration>")
                Dim domain = AppDomain.CreateDomain("PPSControlPanelSettings", Nothing, New AppDomainSetup With {.ApplicationBase = bin, .ConfigurationFile = config})
                s_Shell = CType(domain.CreateInstanceAndUnwrap(GetType(ShellRunner).Assembly.FullName, GetType(ShellRunner).FullName), ShellRunner)
                OnlineSpecifyAptsTests.TimeBoxed(Sub(replies, errors) s_Shell.Start())
            End If
            Return s_Shell
        End Function

        ' PPS Miscellaneous starts the PPS32 program for the user; not installed here, its start
        ' is refused with a message.
        <Fact>
        Public Sub PPSMiscellaneousStartsTheProgram()
            Dim seen As String() = Nothing
            Dim shell = Me.Shell()
            OnlineSpecifyAptsTests.TimeBoxed(Sub(replies, errors) seen = shell.ClickItem("ItemPPSMisc"))

            Assert.Contains(seen, Function(m) m.StartsWith("Unable to start"))
        End Sub

        ' The live update page, opened from its item, stops where PPS8 keeps no live update
        ' folder: Reset, answered Yes, tells that the files were not deleted; OK tells that the old
        ' files were not cleaned up and the choice not saved, and keeps the page open; the choice
        ' (UpdateItems.txt) is not written.
        <Fact>
        Public Sub LiveUpdateSettingsStopAtPPS8()
            Dim opened, reset, ok As String()
            Dim shell = Me.Shell()
            OnlineSpecifyAptsTests.TimeBoxed(Sub(replies, errors)
                                                 opened = shell.ClickItem("ItemLiveSettings")
                                                 reset = shell.ClickOnPage("ButtonReset")
                                                 ok = shell.ClickOnPage("ButtonOk")
                                             End Sub)

            Assert.Empty(opened)
            Assert.Equal({"Are you sure?: Everything will be re-downloaded by the next live-update connection.", "Error deleting files: " & New NotImplementedException().Message, "shown"}, reset)
            Assert.Equal({"Error cleaning up old files: Error deleting old files.. Please manually delete ppsmet*.zip files in pps directory. Error:" & New NotImplementedException().Message,
                          "Error saving settings: PPSTempDir not supported in PPS8", "shown"}, ok)
            Assert.False(File.Exists(Path.Combine(SelnoTix.Legacy.PPS2CBSettings.PPSTempDir, "UpdateItems.txt")))
        End Sub
    End Class
End Namespace
