Imports System.Windows.Forms
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.VB.Tests.EROPSAlternatesTests
Imports SelnoTix.VB.Tests.SuitePrograms

Namespace ControlPanelSettingsTests
    ' Pages of the control panel settings that save no legacy settings, shown on the test's display
    ' as Form1 loads them, for the user of the installation that the application is started on
    ' (account London Air, user LONanna), with the AMEXSY service of a stand-in back-end of its own.
    <Collection(FastroutingSharedData.InstalledSuite.Name)>
    Public Class PagesInProcessTests
        Implements IClassFixture(Of BackEnd)

        ''' <summary>
        ''' Kept for the test that registers the control panel service itself, after construction.
        ''' </summary>
        Private ReadOnly StandIn As BackEnd

        Public Sub New(ByVal backEnd As BackEnd)
            StandIn = backEnd
            ' xUnit builds a new instance for each test while the class fixture is shared, so this
            ' AddUser call reaches the same back-end once per test.
            backEnd.AddUser("LONanna", "pw", "London Air", "Lena", "Olsen", "false", "true", "Ops")
            ValneMexTests.Display.Ensure()
            ' The pages obtain their services through WebServiceFactoryFacade, so the URLs must be
            ' registered before any page is constructed.
            WebServiceFactoryFacade.RegisterAMEXSYService(backEnd.Url("AMEXSYService"))
            WebServiceFactoryFacade.RegisterCustomerCodeService(backEnd.Url("CustomerCodeService"))
        End Sub

        ' The PPS program page shows the account's program settings file (ppsstam.dat of its
        ' configuration folder) in its property grid; Save writes what was changed back.
        <Fact>
        Public Sub ProgramSettingsAreLoadedAndSaved()
            OnlineSpecifyAptsTests.TimeBoxed(Sub(replies, errors)
                                                 Dim user = SelnoTix.Legacy.PPS2CBSettings.GetCurrentUser()
                                                 ' The file lives in the configuration folder of the
                                                 ' current user's account, so the path follows
                                                 ' whichever account the installation's user has.
                                                 Dim file = Path.Combine(SelnoTix.Legacy.MFileLocationsManager.Instance().CompanyConfigurationDir(user.CurrentAccount), "ppsstam.dat")
                                                 Directory.CreateDirectory(Path.GetDirectoryName(file))
                                                 ' Writes 30 comma-separated values with "15" at
                                                 ' index 1 and "0" elsewhere ("0,15,0,...,0") plus a
                                                 ' CRLF; the write must report success or the test
                                                 ' stops here.
                                                 Assert.True(New SelnoTix.Utility.ASIoUtility.FileLockHelper.FileLockHelper().WaitForFileLockAndWrite(file, String.Join(",", Enumerable.Range(0, 30).Select(Function(i) If(i = 1, "15", "0"))) & vbCrLf))
                                                 Using page As New PPSControlPanelSettings.PPSProgramSettings() With {.CurrentUser = user}
                                                     page.Show()
                                                     ' SelectedObject is read by reflection, so the test
                                                     ' needs no compile-time reference to its type;
                                                     ' AirportTemperature is expected to hold the value
                                                     ' at index 1.
                                                     Dim settings = OnlineSpecifyAptsTests.Member(Of PropertyGrid)(page, "PropertyGrid1").SelectedObject
                                                     Assert.Equal("15", CStr(settings.GetType().GetProperty("AirportTemperature").GetValue(settings)))
                                                     settings.GetType().GetProperty("AirportTemperature").SetValue(settings, "20")
                                                     OnlineSpecifyAptsTests.Member(Of Button)(page, "btnSavePPSSettings").PerformClick()
                                                 End Using
                                                 ' Saving must report exactly one message, ending in
                                                 ' ": Settings saved"; it is removed once checked.
                                                 Assert.Single(errors.Seen)
                                                 Assert.EndsWith(": Settings saved", errors.Seen(0))
                                                 errors.Seen.Clear()
                                                 ' Trim drops the trailing CRLF, so splitting on
                                                 ' commas and CRLF yields exactly the 30 values; an
                                                 ' extra line or trailing separator would change the
                                                 ' count.
                                                 Dim values = IO.File.ReadAllText(file).Trim().Split({",", vbCrLf}, StringSplitOptions.None)
                                                 Assert.Equal(30, values.Length)
                                                 ' Only index 1 should differ from what was written:
                                                 ' "15" became "20", its neighbours stay "0".
                                                 Assert.Equal({"0", "20", "0"}, values.Take(3).ToArray())
                                             End Sub)
        End Sub

        ' The AMEXSY page lists the message types the service notifies of and the account's
        ' settings (the SMS tab stays out: the licence grants no AMEXSY SMS); the e-mail types chosen
        ' with the address are saved with the service by OK.
        <Fact>
        Public Sub AMEXSYNotificationsAreChosenAndSaved()
            OnlineSpecifyAptsTests.TimeBoxed(Sub(replies, errors)
                                                 Dim user = SelnoTix.Legacy.PPS2CBSettings.GetCurrentUser()
                                                 Using page As New PPSControlPanelSettings.AMEXSYSettings() With {.CurrentUser = user}
                                                     page.Show()
                                                     ' FPL must be among the available types; Select All
                                                     ' then moves every type out of this list, which is
                                                     ' why it ends empty.
                                                     Dim available = OnlineSpecifyAptsTests.Member(Of ListBox)(page, "lstEmailAvailMsg")
                                                     Assert.Contains("FPL", available.Items.Cast(Of String)())
                                                     OnlineSpecifyAptsTests.Member(Of CheckBox)(page, "CheckBoxNotifyEmail").Checked = True
                                                     OnlineSpecifyAptsTests.Member(Of TextBox)(page, "txtEmailAddress").Text = "ops@londonair.example"
                                                     OnlineSpecifyAptsTests.Member(Of Button)(page, "btnEmailSelectAll").PerformClick()
                                                     Assert.Empty(available.Items)
                                                     ' OK stores the choices with the service; the result
                                                     ' is read back below through a fresh service from
                                                     ' the same factory.
                                                     OnlineSpecifyAptsTests.Member(Of Button)(page, "UiButtonOK").PerformClick()
                                                 End Using
                                                 Using service = WebServiceFactoryFacade.GetAMEXSYService()
                                                     Dim saved = service.GetAMEXSYSettings(user)
                                                     Assert.True(saved.EmailActive)
                                                     Assert.Equal("ops@londonair.example", saved.EmailAddress)
                                                     Assert.Contains("FPL", saved.EmailMessageTypes)
                                                     Assert.Empty(saved.SMSMessageTypes)
                                                 End Using
                                             End Sub)
        End Sub

        ' Error mail that is on, through a mail server, stays on when the error handling tab is
        ' opened and OK pressed.
        <Fact>
        Public Sub ErrorMailStaysOnWhenItsTabIsSaved()
            OnlineSpecifyAptsTests.TimeBoxed(Sub(replies, errors)
                                                 ' Set before the page is constructed so that the
                                                 ' page loads error mail as on, through a server.
                                                 SelnoTix.Legacy.PPS2CBSettings.SMTPServer = "smtp.londonair.example"
                                                 SelnoTix.Legacy.PPS2CBSettings.SMTPSendErrors = True
                                                 Try
                                                     Using page As New PPSControlPanelSettings.AdvancedSettings()
                                                         page.Show()
                                                         ' The error-handling tab is selected before OK so
                                                         ' that its values take part in what OK saves.
                                                         OnlineSpecifyAptsTests.Member(Of Janus.Windows.UI.Tab.UITab)(page, "UiTab1").SelectedTab = OnlineSpecifyAptsTests.Member(Of Janus.Windows.UI.Tab.UITabPage)(page, "UITabErrorHandling")
                                                         OnlineSpecifyAptsTests.Member(Of Button)(page, "UiButtonOK").PerformClick()
                                                     End Using
                                                     Assert.True(SelnoTix.Legacy.PPS2CBSettings.SMTPSendErrors)
                                                 Finally
                                                     SelnoTix.Legacy.PPS2CBSettings.SMTPSendErrors = False
                                                     SelnoTix.Legacy.PPS2CBSettings.SMTPServer = ""
                                                 End Try
                                                 errors.Seen.Clear()
                                             End Sub)
        End Sub

        ' A stored timeout beyond the slider's range leaves the stored proxy address on the page,
        ' so "Test settings and apply" keeps it.
        <Fact>
        Public Sub ProxyAddressIsKeptWithATimeoutOutOfRange()
            ' Registered here rather than in the constructor, as only this page needs the control
            ' panel service.
            WebServiceFactoryFacade.RegisterControlPanelService(StandIn.Url("ControlPanelService"))
            OnlineSpecifyAptsTests.TimeBoxed(Sub(replies, errors)
                                                 ' The current values are saved first so the Finally
                                                 ' block can restore them exactly.
                                                 Dim timeout = SelnoTix.Legacy.PPS2CBSettings.IPTimeout
                                                 Dim address = SelnoTix.Legacy.PPS2CBSettings.ProxyAddress
                                                 ' 120000 is the stored timeout used for the case
                                                 ' described above the test.
                                                 SelnoTix.Legacy.PPS2CBSettings.IPTimeout = 120000
                                                 SelnoTix.Legacy.PPS2CBSettings.ProxyAddress = "proxy.londonair.example"
                                                 Try
                                                     Using page As New PPSControlPanelSettings.ProxyServer()
                                                         page.Show()
                                                         ' UiButton1 is the "Test settings and apply" button.
                                                         OnlineSpecifyAptsTests.Member(Of Button)(page, "UiButton1").PerformClick()
                                                     End Using
                                                     Assert.Equal("proxy.londonair.example", SelnoTix.Legacy.PPS2CBSettings.ProxyAddress)
                                                 Finally
                                                     SelnoTix.Legacy.PPS2CBSettings.IPTimeout = timeout
                                                     SelnoTix.Legacy.PPS2CBSettings.ProxyAddress = address
                                                 End Try
                                                 errors.Seen.Clear()
                                             End Sub)
        End Sub

        ' The database manager lists the PPS database files (pn/pf/pc .mdf and .ldf) of the PPS
        ' temp folder and deletes them; the local SQL Server instance is no Windows service here, which
        ' it tells in its messages.
        <Fact>
        Public Sub DatabaseManagerDeletesThePPSDatabaseFiles()
            OnlineSpecifyAptsTests.TimeBoxed(Sub(replies, errors)
                                                 Dim temp = SelnoTix.Legacy.PPS2CBSettings.PPSTempDir
                                                 Directory.CreateDirectory(temp)
                                                 ' Four names start with pn, pf or pc and must be
                                                 ' listed; notes.mdf has none of these prefixes and
                                                 ' must be left alone.
                                                 Dim files = {"pn2401.mdf", "pn2401.ldf", "pf77.mdf", "pc5.ldf", "notes.mdf"}.Select(Function(f) Path.Combine(temp, f)).ToArray()
                                                 For Each f In files
                                                     File.WriteAllText(f, "db")
                                                 Next
                                                 Using manager As New PPSControlPanelSettings.frmDbMngr()
                                                     manager.Show()
                                                     Dim listed = OnlineSpecifyAptsTests.Member(Of ListBox)(manager, "lstFiles")
                                                     ' Both sides are sorted so the check does not depend
                                                     ' on the order the list box was filled in.
                                                     Assert.Equal(files.Take(4).OrderBy(Function(f) f), listed.Items.Cast(Of String)().OrderBy(Function(f) f))
                                                     ' The message about SQL Server is expected already
                                                     ' while the manager shows, before anything is
                                                     ' deleted.
                                                     Assert.Contains(errors.Seen, Function(m) m.Contains("doesn't exist or is not running"))
                                                     OnlineSpecifyAptsTests.Member(Of Button)(manager, "btnDeleteFiles").PerformClick()
                                                     ' Deleting the files also clears the list box.
                                                     Assert.Empty(listed.Items)
                                                 End Using
                                                 ' Only notes.mdf may still exist after the deletion;
                                                 ' the test then removes it so the temp folder is
                                                 ' left empty.
                                                 Assert.Equal({files(4)}, files.Where(Function(f) File.Exists(f)).ToArray())
                                                 File.Delete(files(4))
                                                 errors.Seen.Clear()
                                             End Sub)
        End Sub
    End Class
End Namespace
