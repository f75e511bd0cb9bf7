Imports SelnoTix.VB.Tests.SqlServerStandIn
Imports SelnoTix.VB.Tests.SuitePrograms

Namespace FastRoutingTests
    ' FastRouting.exe as PPS starts it, under Xvfb, on an installation of its own whose NAV2 data set
    ' is the navigation tests' database on the SQL Server stand-in and whose settings come from the
    ' stand-in back-end; stopped after 40 seconds (the program runs until its window is closed).
    <Collection("SuitePrograms")>
    Public Class ProgramTests
        Implements IClassFixture(Of BackEnd)

        Private ReadOnly StandIn As BackEnd

        Public Sub New(ByVal backEnd As BackEnd)
            StandIn = backEnd
        End Sub

        ' The program on an installation of its own: the NAV2 data set valid now is the navigation
        ' tests' database, and the account's corporate settings, whose features the map's basic
        ' data reads.
        Friend Shared Function NewRun(ByVal StandIn As BackEnd) As ProgramRun
            Dim program = New ProgramRun("065_FastRouting", "FastRouting.exe", "WebConfigurationsEndpointAddress", StandIn.Url("WebConfigurations"),
                                         "TokenServiceEndpointAddress", StandIn.Url("TokenService"))
            Dim installation As New PpsInstallation(program, "secret1")
            Dim machine = Path.Combine(program.Folder, "registry", "LocalMachine")
            ProgramRun.WriteRegistryKey(machine, "SOFTWARE\SELNOTIX\8.0\Common\NAV2\1", "Name", "2612", "ConnectionString", NavigationTests.Nav2ConnectionString,
                                        "ValidFrom", Date.Today.AddDays(-3).ToString("yyyy-MM-dd"), "ValidTo", Date.Today.AddDays(25).ToString("yyyy-MM-dd"), "Created", Date.Today.AddDays(-10).ToString("yyyy-MM-dd"))
            File.WriteAllText(Path.Combine(Directory.CreateDirectory(Path.Combine(installation.Share, "EKCH", "Configuration")).FullName, "CorporateSettings.xml"),
                              "<CorporateSettings><SettingsDivision Name=""Features""><Setting Key=""AvoidFIR"" Value=""""/></SettingsDivision></CorporateSettings>")
            Return program
        End Function

        ' The data sets valid at the STD are chosen and the map window opens in normal mode with
        ' the user's basic data.
        <Fact>
        Public Sub StartsFromPpsArgumentsAndOpensTheMap()
            Using program = NewRun(StandIn)
                Dim std = Date.Today.AddDays(1).ToString("yyyyMMdd") & "1200"
                Using p = program.Start("timeout", "40 xvfb-run -a mono """ & program.Exe & """ /ATCADEP/EDDF/ATCDEST/EDDM/FLIGHTLEVEL/350/SCHTIMEDEP/" & std & "/ATCROUTE/FFM_UL975_TABUM/")
                    Assert.True(p.WaitForExit(90000), "FastRouting was not stopped")
                End Using
                Dim log = File.ReadAllText(Directory.GetFiles(program.Folder, "Fastrouting.log", SearchOption.AllDirectories).Single())
                Assert.Contains("Starting Fastrouting", log)
                ' The NAV2 data set valid at the STD is read from its database.
                Assert.Contains("VHFNavaids imported", log)
                ' The main form's map has loaded the user's basic data (its actions are logged).
                Assert.Contains("Basic Data loaded", log)
                Assert.Contains("Fastrouting started", log)
            End Using
        End Sub

        ' Started to show an airway, the map window opens over the airway, titled with it.
        <Fact>
        Public Sub ShowsTheAirwayItWasStartedFor()
            Using program = NewRun(StandIn)
                Dim windows = program.WindowsAfter("ShowAirwayUL975")
                Dim titles = String.Join(" ", Text.RegularExpressions.Regex.Matches(windows, """[^""]+""").Cast(Of Text.RegularExpressions.Match)().Select(Function(m) m.Value).Distinct())
                Assert.True(titles.Contains(" - UL975"""), titles)
                Assert.DoesNotContain("""LOADING ", windows)
            End Using
        End Sub
    End Class

    ' The route handed back: the run's user airports come through the installed CSV configuration in the
    ' common application data (/usr/share under Mono), which the installed collection's tests share.
    <Collection(FastroutingSharedData.InstalledSuite.Name)>
    Public Class RouteHandBackTests
        Implements IClassFixture(Of BackEnd)

        Private ReadOnly StandIn As BackEnd

        Public Sub New(ByVal backEnd As BackEnd)
            StandIn = backEnd
        End Sub

        ' The route given on the command line is built on the map; closing the window (Route,
        ' Exit) ends the program and hands the route back in OUTPUTDIR's ATCOUT.PPS as 137's FastroutingGenerator reads it: the
        ' airway with the point where it is left, the direct point after it, the level, no SID/STAR,
        ' the distance and the target level reached.
        <Fact>
        Public Sub ClosingTheWindowWritesTheRouteToTheOutputFolder()
            Using program = ProgramTests.NewRun(StandIn)
                Dim account As New SelnoTix.Legacy.LegacyPPSAccount(1, "EKCH", True, "London Air", New SelnoTix.Utility.ASIoUtility.ASDirectory(Path.Combine(program.Folder, "share", "EKCH")))
                Using New MapTests.InstalledUserAirports(New SelnoTix.Legacy.LegacyPPSUser(1, "pilot1", "pw", account, True))
                    Dim std = Date.Today.AddDays(1).ToString("yyyyMMdd") & "1200"
                    Directory.CreateDirectory(Path.Combine(program.Folder, "out"))
                    RunAndExit(program, "/ATCADEP/EDDF/ATCDEST/EDDM/FLIGHTLEVEL/350/SCHTIMEDEP/" & std & "/OUTPUTDIR/out/ATCROUTE/FFM_UL975_TABUM_DCT_MIQ/", "")
                End Using
                Dim fields = program.Text(Path.Combine("out", "ATCOUT.PPS")).Split(","c)
                Assert.Equal({"FFM UL975 TABUM MIQ", " 350", " ", " "}, fields.Take(4))
                Assert.InRange(CInt(fields(4)), 150, 250)
                Assert.Equal(" TRUE", fields(5))
            End Using
        End Sub

        ' Starts FastRouting under Xvfb with the arguments, runs the xdotool steps on its window ($w) after
        ' 30 seconds, once it shows, then closes it from its menu (Route, Exit), which ends the program.
        Private Shared Sub RunAndExit(ByVal program As ProgramRun, ByVal args As String, ByVal steps As String)
            Dim script = String.Format("mono ""{0}"" {1} & sleep 30; {2}{3}" &
                                       "xdotool mousemove --window $w 20 12 click 1; sleep 2; " &
                                       "xdotool mousemove --window $w 60 277; sleep 1; xdotool mousemove --window $w 62 278; sleep 1; xdotool click 1; wait $!", program.Exe, args, ProgramRun.WaitLoop("w=$(xdotool search --name "" - EDDF EDDM$"" | head -1); [ -n ""$w"" ]", 30), steps)
            Using p = program.Start("timeout", "200 xvfb-run -a sh -c '" & script & "'")
                Assert.True(p.WaitForExit(210000), "FastRouting was not stopped")
                Assert.Equal(0, p.ExitCode)
            End Using
        End Sub

        ' The network manager's routes for the flight (the stand-in's CFMU route service at the
        ' endpoint of the program's settings, a route stored for the pair) are listed with their lengths
        ' (Route, CFMU route assistance); the chosen one replaces the route, which is handed back.
        <Fact>
        Public Sub CfmuRouteAssistanceReplacesTheRoute()
            Using program = ProgramTests.NewRun(StandIn)
                Dim config = Xml.Linq.XDocument.Load(program.Exe & ".config")
                config.Root.Element("appSettings").Add(New Xml.Linq.XElement("add", New Xml.Linq.XAttribute("key", "CFMURouteServiceEndpointAddress"), New Xml.Linq.XAttribute("value", StandIn.Url("CFMURouteService"))))
                config.Save(program.Exe & ".config")
                File.AppendAllText(Path.Combine(StandIn.DataFolder, "cityroutes.txt"), vbLf & "EDDF;EDDM;ANEKI UL975 TABUM;165.0" & vbLf)
                Dim account As New SelnoTix.Legacy.LegacyPPSAccount(1, "EKCH", True, "London Air", New SelnoTix.Utility.ASIoUtility.ASDirectory(Path.Combine(program.Folder, "share", "EKCH")))
                Using New MapTests.InstalledUserAirports(New SelnoTix.Legacy.LegacyPPSUser(1, "pilot1", "pw", account, True))
                    Dim std = Date.Today.AddDays(1).ToString("yyyyMMdd") & "1200"
                    Directory.CreateDirectory(Path.Combine(program.Folder, "out"))
                    ' The dialog's first route, then OK.
                    RunAndExit(program, "/ATCADEP/EDDF/ATCDEST/EDDM/FLIGHTLEVEL/350/SCHTIMEDEP/" & std & "/OUTPUTDIR/out/ATCROUTE/FFM_UL975_TABUM_DCT_MIQ/",
                               "xdotool mousemove --window $w 20 12 click 1; sleep 2; xdotool mousemove --window $w 60 150; sleep 1; xdotool mousemove --window $w 62 151; sleep 1; xdotool click 1; sleep 5; " &
                               ProgramRun.WaitLoop("d=$(xdotool search --name ""CFMU Route Assistance"" | head -1); [ -n ""$d"" ]") & "xdotool mousemove --window $d 70 22 click 1; sleep 1; xdotool mousemove --window $d 603 363 click 1; sleep 3; ")
                End Using
                Assert.StartsWith("ANEKI UL975 TABUM, 350", program.Text(Path.Combine("out", "ATCOUT.PPS")))
            End Using
        End Sub
    End Class
End Namespace
