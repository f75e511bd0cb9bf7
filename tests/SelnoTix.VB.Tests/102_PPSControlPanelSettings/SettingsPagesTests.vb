Imports SelnoTix.VB.Tests.SuitePrograms
Imports Xceed.Zip

Namespace ControlPanelSettingsTests
    ' PPSControlPanelSettings.exe as the tray starts it with a page, on an installation of its own under
    ' Xvfb with the stand-in back-end; a user's clicks and keys reach it through xdotool (Debian's
    ' xdotool): Mono's X driver gives each control a window named by its text.
    <Collection("SuitePrograms")>
    Public Class SettingsPagesTests
        Implements IClassFixture(Of BackEnd)

        Private ReadOnly StandIn As BackEnd

        Public Sub New(ByVal backEnd As BackEnd)
            StandIn = backEnd
        End Sub

        Private Function Program() As ProgramRun
            Return New ProgramRun("102_PPSControlPanelSettings", "PPSControlPanelSettings.exe", StandIn.Endpoints("ControlPanelService", "CrewBriefingUserService", "AMEXSYService", "CustomerCodeService"))
        End Function

        ' Starts the program with its arguments under Xvfb; after 20 seconds each step, three seconds
        ' apart, clicks the window named by the step's text a second after it shows (within a minute and a
        ' half; a dialog that has just shown may still be moving to its place), or
        ' presses keys ("key:End BackSpace") or types text ("type:8080") into the window with the focus, or
        ' waits until a window of that name ("shown:PPS: London Air") or a file ("file:/tmp/f") is there,
        ' within a minute and a half; then the window titles on the display are listed (xwininfo) and the
        ' program is stopped, all within five minutes. A window or file that is not there in time leaves
        ' the steps after it and fails the test with the window list and the program's output, which then
        ' ends with its threads' stacks (Mono writes them on SIGQUIT), where a second run of the steps
        ' (ProgramRun.Twice) misses one too.
        Friend Shared Function WindowsAfterSteps(ByVal run As ProgramRun, ByVal args As String, ByVal ParamArray steps As String()) As String
            Dim script As New Text.StringBuilder(String.Format("mono ""{0}"" {1} > output.txt 2>&1 & sleep 20; ", run.Exe, args))
            For Each [step] In steps
                Dim wait As String = Nothing
                Dim action = ":"
                If [step].StartsWith("key:") Then
                    action = String.Format("xdotool key {0}; sleep 1", [step].Substring(4))
                ElseIf [step].StartsWith("shown:") Then
                    wait = "xdotool search --name ""^" & [step].Substring(6) & "$"" > /dev/null"
                ElseIf [step].StartsWith("file:") Then
                    wait = "[ -e """ & [step].Substring(5) & """ ]"
                ElseIf [step].StartsWith("type:") Then
                    action = String.Format("xdotool type ""{0}""; sleep 1", [step].Substring(5))
                Else
                    wait = "w=$(xdotool search --onlyvisible --name ""^" & [step] & "$"" | tail -1); [ -n ""$w"" ]"
                    action = "[ -n ""$w"" ] && sleep 1 && xdotool mousemove --window $w 4 4 click 1; sleep 3"
                End If
                script.Append("[ -e missed.txt ] || { ")
                If wait IsNot Nothing Then script.Append(ProgramRun.WaitLoop(wait, otherwise:="echo """ & [step] & """ > missed.txt"))
                script.Append(action).Append("; }; ")
            Next
            ' Mono's registry writes a changed key a few seconds later, so the program is stopped 10 s after the list.
            script.Append("xwininfo -root -tree > windows.txt; [ -e missed.txt ] && kill -QUIT $!; sleep 10; kill $!")
            Assert.True(ProgramRun.Twice(Sub()
                                             IO.File.Delete(Path.Combine(run.Folder, "missed.txt"))
                                             Using p = run.Start("timeout", "300 xvfb-run -a sh -c '" & script.ToString() & "'")
                                                 Assert.True(p.WaitForExit(310000), "the program was not stopped")
                                             End Using
                                         End Sub, Function() run.Text("missed.txt") Is Nothing), "not there: " & run.Text("missed.txt") & run.Report)
            Return run.Text("windows.txt")
        End Function

        ' The values of the user's legacy settings (HKCU) that the program wrote, one "name=value" a line.
        Friend Shared Function UserSettings(ByVal installation As PpsInstallation) As String
            Dim store = Path.Combine(installation.Home, ".mono", "registry", "CurrentUser")
            Return String.Join(vbLf, Directory.GetFiles(store, "values.xml", SearchOption.AllDirectories).SelectMany(
                Function(f) Xml.Linq.XDocument.Load(f).Root.Elements("value").Select(Function(v) v.Attribute("name").Value & "=" & v.Value)))
        End Function

        ' The proxy page tests the connection to the control panel service when it opens and
        ' shows the service's endpoint; a specific proxy server with the port typed in is kept in
        ' the user's settings by "Test settings and apply".
        <Fact>
        Public Sub ProxyPageTestsTheConnectionAndAppliesTheSettings()
            Using run = Program()
                Dim installation As New PpsInstallation(run, "secret1")
                Dim windows = WindowsAfterSteps(run, "PROXY", "OK", "OK", "Specific proxy server", "80", "key:End BackSpace BackSpace", "type:8080",
                                                "Test settings and apply if successful", "OK")

                Assert.Contains("""" & StandIn.Url("ControlPanelService") & """", windows)
                Assert.Contains("""You are currently connected.  Your proxy settings seems to be correct""", windows)
                Dim settings = UserSettings(installation)
                Assert.Contains("USEPROXY=YES", settings)
                Assert.Contains("PROXYPORT=8080", settings)
            End Using
        End Sub

        ' The status bar's list of the installed accounts (by their users) drops down on a click; the
        ' account chosen there has its user validated and its PPS name shown.
        <Fact>
        Public Sub AccountChosenFromTheStatusBar()
            Using run = Program()
                Dim installation As New PpsInstallation(run, "secret1")
                ProgramRun.WriteRegistryKey(Path.Combine(run.Folder, "registry", "LocalMachine"), "SOFTWARE\SELNOTIX\Accounts\2", "Name", "Oslo Air", "ICAO_ID", "ENGM")
                ProgramRun.WriteRegistryKey(Path.Combine(installation.Home, ".mono", "registry", "CurrentUser"), "SOFTWARE\SELNOTIX\Users\2", "UserName", "admin1", "CurrentAccount", "2",
                                            "Password", "#" & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("secret2")))
                Dim windows = WindowsAfterSteps(run, "", "PPS: London Air", "key:Down Return", "shown:PPS: Oslo Air")

                Assert.Contains("""PPS: Oslo Air""", windows)
            End Using
        End Sub

        ' On an installation with legacy settings (the workstation's description and contact), a user
        ' saved for the account on the credentials page is validated by the control panel service at the
        ' next start, which shows the account's PPS name.
        <Fact>
        Public Sub SavedUserValidatesAtTheNextStart()
            StandIn.AddUser("LONkim", "pw2", "London Air", "Kim", "Lund", "false", "false", "Ops")
            Using run = Program()
                Dim installation As New PpsInstallation(run, "secret1")
                ' The first three letters of a user's name are its account's ICAO id.
                ProgramRun.WriteRegistryKey(Path.Combine(run.Folder, "registry", "LocalMachine"), "SOFTWARE\SELNOTIX\Accounts\1", "Name", "London Air", "ICAO_ID", "LON")
                ProgramRun.WriteRegistryKey(Path.Combine(installation.Home, ".mono", "registry", "CurrentUser"), "Software\SELNOTIX\Legacy\PPS\PPSTray", "WorkstationDescription", "Ops desk 1", "ContactName", "Kim")
                WindowsAfterSteps(run, "CREDENTIALS", "Username", "key:Tab", "type:LONkim", "key:Tab", "type:pw2", "OK")
                Dim windows = WindowsAfterSteps(run, "", "shown:CB Username: LONKIM")

                Assert.Contains("""CB Username: LONKIM""", windows)
                Assert.Contains("""PPS: London Air""", windows)
            End Using
        End Sub

        ' On an installation with legacy settings (the document upload folder), the advanced settings
        ' save the tabs that were opened: "Force Silent-mode", ticked by an admin on the flight-log upload
        ' tab (the first, opened with the page), and "Prompt for file name when printing to PDF", ticked on
        ' the document upload tab chosen by its header, are kept in the user's settings by OK.
        <Fact>
        Public Sub AdvancedSettingsKeepTheOpenedTabs()
            Using run = Program()
                Dim installation As New PpsInstallation(run, "secret1")
                Dim user = Path.Combine(installation.Home, ".mono", "registry", "CurrentUser")
                ProgramRun.WriteRegistryKey(user, "SOFTWARE\SELNOTIX\Users\1", "UserName", "admin1", "CurrentAccount", "1",
                                            "Password", "#" & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("secret2")))
                ProgramRun.WriteRegistryKey(user, "Software\SELNOTIX\Legacy\PPS\DOC2CB", "DIR", installation.Assets)
                WindowsAfterSteps(run, "ADVANCEDSETTINGS", "Force Silent-mode", "Document Upload", "Prompt for file name when printing to PDF", "OK")

                Dim settings = UserSettings(installation)
                Assert.Contains("ForceSilent=YES", settings)
                Assert.Contains("PROMPT_FOR_FILENAME=YES", settings)
            End Using
        End Sub

        ' An installation that uploads its group (group.srv in the account's assets, as the group
        ' mode "Group Server" leaves it, and 066's GroupUpload.exe in the PPS8 program folder) shows
        ' the uploader's buttons behind the confirmation of the implications; "Create Group Upload
        ' Schedule" makes the 30-minute task that starts GroupUpload, and "Group Upload" starts it in
        ' its folder, which uploads the group's zip to the control panel service.
        <Fact>
        Public Sub GroupServerUploadsAndCreatesTheUploadSchedule()
            Using run = Program(), uploader As New ProgramRun("066_GroupUpload", "GroupUpload.exe", "ControlPanelServiceEndpointAddress", StandIn.Url("ControlPanelService"))
                Dim installation As New PpsInstallation(run, "secret1")
                File.WriteAllText(Path.Combine(installation.Assets, "group.srv"), "OPSGROUP")
                Directory.CreateDirectory(Path.Combine(run.Folder, "PPS8"))
                For Each file In Directory.GetFiles(uploader.Folder)
                    IO.File.Copy(file, Path.Combine(run.Folder, "PPS8", Path.GetFileName(file)))
                Next
                WindowsAfterSteps(run, "GROUPSETTINGS", "I understand the implications of setting up Group functionality.", "OK", "Create Group Upload Schedule", "shown:GROUP UPLOAD Schedule created", "OK", "Group Upload", "file:" & StandIn.Record("upload_OPSGROUP"))

                Dim task = File.ReadAllText(Path.Combine(installation.Home, ".local", "share", "TaskScheduler", "Tasks", "PPS Group Upload.job"))
                Assert.Contains(Path.Combine(run.Folder, "PPS8", "GroupUpload.exe"), task)
                Assert.Contains("GROUP", task)
                Assert.Contains("Group.nfo", QuickZip.GetZipContents(StandIn.Record("upload_OPSGROUP"), "*").Select(Function(i) i.Name))
            End Using
        End Sub
    End Class
End Namespace
