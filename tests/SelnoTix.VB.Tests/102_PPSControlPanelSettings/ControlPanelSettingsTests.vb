Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports PPSControlPanelSettings
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.VB.Tests.WinFormsPrograms

Namespace ControlPanelSettings
    ' 102 PPS Control Panel Settings: the MDI shell and its pages, on an installed PPS with the stand-in back-end.
    Public Class ControlPanelSettingsTests
        Implements IClassFixture(Of InstalledPPS), IDisposable

        Private ReadOnly m_Boxes As New List(Of String)

        ' J1: started from the tray with a page argument, the shell opens that page; the AMEXSY settings page wants
        ' an administrator, which pilot1 is not.
        <Fact>
        Public Sub PageArgumentOpensThePageWithItsChecks()
            Using run = StartProgram(ProgramCopy("102_PPSControlPanelSettings", "PPSControlPanelSettings.exe"), "AMEXSYSETTINGS")
                Assert.True(run.WaitsIn("MessageBox.Show", "PPSControlPanelSettings.Form1.LoadFormFromCommandLineArg", 90), run.Output)
            End Using
        End Sub

        ' J1: the button bar opens a page as the shell's MDI child. J4: the proxy page tests the connection with the
        ' control panel service as it opens and shows the endpoint it reached.
        <Fact>
        Public Sub ButtonBarOpensTheProxyPageWhichTestsTheConnection()
            Dim form = NewForm(Sub(box) m_Boxes.Add(DialogText(box)))

            Click(form, "ItemProxy")

            Dim page = ClientForm(form)
            Assert.IsType(Of ProxyServer)(page)
            Assert.True(page.Visible)
            Assert.Contains("Test: You are currently connected.  Your proxy settings seems to be correct", m_Boxes)
            Assert.Equal(BackEndUrl("ControlPanelService"), Field(Of Label)(page, "LabelWSVersion").Text)
        End Sub

        ' J2: the account menu lists the installed users; picking one switches the user and validates it.
        <Fact>
        Public Sub AccountMenuSwitchesTheUser()
            Dim form = NewForm(Sub(box) m_Boxes.Add(DialogText(box)))
            Dim menu = Field(Of Janus.Windows.Ribbon.DropDownCommand)(form, "dcmdPPSName")
            Assert.Equal("PPS: PPS-DEMO", menu.Text)
            Assert.Equal({"dispatch1", "pilot1"}, menu.Commands.Select(Function(c) c.Text).ToArray())

            menu.Commands.First(Function(c) c.Text = "dispatch1").PerformClick()

            Assert.Equal("PPS: PPS-CARGO", Field(Of Janus.Windows.Ribbon.DropDownCommand)(form, "dcmdPPSName").Text)
            form.Dispose()
        End Sub

        ' J11: the PPS Misc item starts the PPS32 helper program of the user's account; it is not installed here, so
        ' the launcher says so.
        <Fact>
        Public Sub PPSMiscItemStartsTheHelperProgram()
            Dim form = NewForm(Sub(box) m_Boxes.Add(DialogText(box)))

            Click(form, "ItemPPSMisc")

            Assert.Contains(m_Boxes, Function(b) b.StartsWith("Unable to start PPS Miscellaneous: "))
        End Sub

        ' J7: the PPS program page shows the account's ppsstam.dat and saves a changed value, keeping the others.
        <Fact>
        Public Sub ProgramSettingsAreReadAndSaved()
            Dim form = NewForm(Sub(box) m_Boxes.Add(DialogText(box)))
            Dim file = Path.Combine(SelnoTix.Legacy.MFileLocationsManager.Instance().CompanyConfigurationDir(SelnoTix.Legacy.PPS2CBSettings.GetCurrentAccount()), "ppsstam.dat")
            Directory.CreateDirectory(Path.GetDirectoryName(file))
            Dim fields = Enumerable.Range(0, 102).Select(Function(i) i.ToString()).ToArray()
            fields(2) = """LFFF,EDGG"""
            IO.File.WriteAllLines(file, Enumerable.Range(0, 11).Select(Function(l) String.Join(",", fields.Skip(l * 10).Take(10))))

            Click(form, "ItemPPSProgram")
            Dim settings = CType(Field(Of PropertyGrid)(ClientForm(form), "PropertyGrid1").SelectedObject, clsPPSSettings)
            Assert.Equal("94", settings.ReferenceAirport)
            Assert.Equal("32", settings.SIDAddDistance)
            settings.SIDAddDistance = "12"
            Field(Of Button)(ClientForm(form), "btnSavePPSSettings").PerformClick()

            Assert.Contains(m_Boxes, Function(b) b.EndsWith("Settings saved"))
            Dim saved = IO.File.ReadAllText(file).Split({","c, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            Assert.Equal("12", saved(33))
            Assert.Equal("""LFFF", saved(2))
            Assert.Equal("101", saved.Last())
            form.Dispose()
        End Sub

        ' J8: an administrator's (dispatch1, company settings admin) AMEXSY page: the SMS tab needs the AMEXSY_SMS licence code, which the licence server
        ' refuses; the e-mail notification types and address are saved through the AMEXSY service and read back.
        <Fact>
        Public Sub AMEXSYNotificationSettingsAreSavedThroughTheService()
            Dim form = NewForm(Sub(box) m_Boxes.Add(DialogText(box)))
            Field(Of Janus.Windows.Ribbon.DropDownCommand)(form, "dcmdPPSName").Commands.First(Function(c) c.Text = "dispatch1").PerformClick()
            Click(form, "ItemAMEXSYSettings")
            Dim page = ClientForm(form)
            Assert.IsType(Of AMEXSYSettings)(page)
            Assert.DoesNotContain(Field(Of Janus.Windows.UI.Tab.UITab)(page, "UiTab1").TabPages, Function(p) p.Name = "TabSMS")

            Dim available = Field(Of ListBox)(page, "lstEmailAvailMsg")
            available.SelectedItems.Add("ACK")
            available.SelectedItems.Add("REJ")
            Field(Of Button)(page, "btnEmailSelect").PerformClick()
            Field(Of CheckBox)(page, "CheckBoxNotifyEmail").Checked = True
            Field(Of TextBox)(page, "txtEmailAddress").Text = "ops@example.com"
            Field(Of Button)(page, "UiButtonOK").PerformClick()

            Assert.True(m_Boxes.Count = 0, String.Join(vbLf, m_Boxes))
            Using service = WebServiceFactoryFacade.GetAMEXSYService()
                Dim saved = service.GetAMEXSYSettings(CType(form.GetType().GetField("CurrentUser", BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static).GetValue(form), ASInterfaces.UserInterfaces.IUser))
                Assert.True(saved.EmailActive)
                Assert.Equal("ops@example.com", saved.EmailAddress)
                Assert.Equal({"ACK", "REJ"}, saved.EmailMessageTypes.ToArray())
            End Using
            form.Dispose()
        End Sub

        ' J10: the database manager lists the PPS database files in the PPS temp folder and deletes them; listing the
        ' databases of the local instance needs Windows authentication, which SqlClient can't do here: its error shows.
        <Fact>
        Public Sub DatabaseManagerListsAndDeletesTheDatabaseFiles()
            ASConfiguration.EApplication.StartApplication(New SelnoTix.Domain.ManagerFactory.MManagerFactory())
            EApplicationAccessor.SetApplicationInstance(ASConfiguration.EApplication.Instance)
            Dim temp = SelnoTix.Legacy.PPS2CBSettings.PPSTempDir
            Directory.CreateDirectory(temp)
            Dim files = {"pn2401.mdf", "pn2401_log.ldf", "pc1234.mdf", "notes.txt"}.Select(Function(f) Path.Combine(temp, f)).ToArray()
            For Each f In files
                IO.File.WriteAllText(f, "x")
            Next
            Display()
            Dim manager As New frmDbMngr()
            HandleDialogs(manager, Sub(box) m_Boxes.Add(DialogText(box)))
            manager.Show()

            Dim listed = Field(Of ListBox)(manager, "lstFiles").Items.Cast(Of String)().ToList()
            Assert.Equal(3, listed.Count)
            Assert.DoesNotContain(files(3), listed)
            Assert.Empty(Field(Of ListBox)(manager, "lstDatabases").Items)
            Assert.NotEmpty(m_Boxes)

            Field(Of Button)(manager, "btnDeleteFiles").PerformClick()
            Assert.False(IO.File.Exists(files(0)) OrElse IO.File.Exists(files(2)))
            Assert.True(IO.File.Exists(files(3)))
            manager.Dispose()
        End Sub

        ' The shell as the tray starts it (Load has run), its endpoints at the test's stand-in; its dialogs are handed
        ' to onBox and closed.
        Private Shared Function NewForm(ByVal onBox As Action(Of Form)) As Form1
            Display()
            PointAppSettingsAtBackEnd()
            Dim form As New Form1()
            HandleDialogs(form, onBox)
            form.Show()
            Application.DoEvents()
            Return form
        End Function

        Private Shared Sub Click(ByVal form As Form1, ByVal key As String)
            Dim bar = Field(Of Janus.Windows.ButtonBar.ButtonBar)(form, "ButtonBar1")
            bar.PerformClick(bar.Groups(0).Items.First(Function(i) i.Key = key))
            Application.DoEvents()
        End Sub

        Private Shared Function ClientForm(ByVal form As Form1) As Form
            Return CType(GetType(Form1).GetField("ClientForm", BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static).GetValue(form), Form)
        End Function

        Private Shared Function Field(Of T)(ByVal form As Object, ByVal name As String) As T
            Return CType(form.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(form), T)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each open In Application.OpenForms.Cast(Of Form)().ToList()
                open.Dispose()
            Next
            SelnoTix.Legacy.PPS2CBSettings.LocalSettingsPassword = ""
        End Sub
    End Class
End Namespace
