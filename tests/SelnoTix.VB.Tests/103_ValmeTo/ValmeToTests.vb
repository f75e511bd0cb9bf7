Imports System.Reflection
Imports System.Windows.Forms
Imports ASConfiguration
Imports SelnoTix.Domain.ManagerFactory
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.VB.Tests.WinFormsPrograms

Namespace ValmeToMonitor
    ' 103 ValmeTo, the AMEXSY message monitor. Its viewer sits behind the AMEXSY licence code (072), and the licence
    ' server stand-in refuses every account, so each start ends at the "Access blocked" box: the jobs run up to it.
    Public Class ValmeToTests
        Implements IClassFixture(Of InstalledPPS), IDisposable

        Private ReadOnly m_Shared As String

        ' J1: started as the shell starts it, with an AMEXSY.ini on the command line: the ini's user is found among
        ' the installed users and the start runs on to the licence check, which blocks the viewer.
        <Fact>
        Public Sub StartWithIniFileFindsTheUserAndStopsAtTheLicenceRefusal()
            StartApplication()
            Dim log = Path.Combine(PPSFileSystem.GetHomepath(), "AMEXSY.log")
            Dim logStart = If(File.Exists(log), New FileInfo(log).Length, 0L)
            Dim ini = Path.Combine(m_Shared, "AMEXSY.ini")
            File.WriteAllText(ini, "USER;pilot1" & vbCrLf & "USERLIST;pilot1;dispatch1" & vbCrLf)

            Using run = StartProgram(ProgramCopy("103_ValmeTo", "ValmeTo.exe"), """" & ini & """")
                Assert.True(run.WaitsIn("MessageBox.Show", "ValmeTo.Form1.LoadAmexyControl", 90), run.Output)
            End Using

            Using reader As New StreamReader(New FileStream(log, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                reader.BaseStream.Position = logStart
                Dim written = reader.ReadToEnd()
                Assert.Contains("AMEXSY is started with Commandline", written)
                Assert.Contains("User is found in inifile", written)
            End Using
        End Sub

        ' J2: picking the second account in the ribbon switches to its user, validates it with the control panel
        ' service and asks the licence check again; J1's validation shows the first account's PPS name.
        <Fact>
        Public Sub AccountCommandSwitchesUserAndChecksTheLicenceAgain()
            Dim refusals = 0
            Dim form = NewForm(Sub(box) If box.Text = "Access blocked" Then refusals += 1)

            form.InitForm("pilot1", Nothing)
            Assert.Equal(1, refusals)
            Assert.Equal("PPS Name: PPS-DEMO", Control(Of Janus.Windows.Ribbon.StatusBarPanel)(form, "spnlPPSName").Text)
            Dim second = Control(Of Janus.Windows.Ribbon.DropDownCommand)(form, "dcmdSecond")
            Assert.Equal("dispatch1", second.Text)

            second.PerformClick()

            Assert.Equal(2, refusals)
            Assert.Equal("PPS Name: PPS-CARGO", Control(Of Janus.Windows.Ribbon.StatusBarPanel)(form, "spnlPPSName").Text)
            Assert.False(Control(Of Janus.Windows.Ribbon.DropDownCommand)(form, "dcmdThird").Visible)
            form.Dispose()
        End Sub

        ' J14: when the window's screen no longer matches the stored display, it moves to the first screen and
        ' that screen's name is stored.
        <Fact>
        Public Sub DisplayChangeMovesTheWindowToTheFirstScreen()
            Dim form = NewForm(Sub(box)
                               End Sub)
            Dim settings = GetType(ValmeTo.Form1).Assembly.GetType("ValmeTo.My.MySettings").GetProperty("Default").GetValue(Nothing)
            settings.CurrentDisplay = "gone"
            form.Location = New Drawing.Point(300, 200)

            form.GetType().GetMethod("SystemEvents_DisplaySettingsChanged", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {Nothing, EventArgs.Empty})

            Assert.Equal(Screen.AllScreens.First().Bounds.Location, form.Location)
            Assert.Equal(Screen.FromControl(form).DeviceName, settings.CurrentDisplay)
            form.Dispose()
        End Sub

        Private Shared Sub StartApplication()
            EApplication.StartApplication(New MManagerFactory())
            EApplicationAccessor.SetApplicationInstance(EApplication.Instance)
        End Sub

        ' The main form as its Load leaves it (services registered, here at the test's stand-in); every message box
        ' it opens is handed to onBox and closed.
        Private Shared Function NewForm(ByVal onBox As Action(Of Form)) As ValmeTo.Form1
            Display()
            StartApplication()
            WebServiceFactoryFacade.RegisterControlPanelService(BackEndUrl("ControlPanelService"))
            WebServiceFactoryFacade.RegisterCrewBriefingUserService(BackEndUrl("CrewBriefingUserService"))
            Dim form As New ValmeTo.Form1()
            HandleDialogs(form, onBox)
            Return form
        End Function

        Private Shared Function Control(Of T)(ByVal form As Form, ByVal name As String) As T
            Return CType(form.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), T)
        End Function

        Public Sub New(ByVal installation As InstalledPPS)
            m_Shared = installation.Folder
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each open In Application.OpenForms.Cast(Of Form)().ToList()
                open.Dispose()
            Next
        End Sub
    End Class
End Namespace
