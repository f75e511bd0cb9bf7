Imports SelnoTix.VB.Tests.SqlServerStandIn
Imports SelnoTix.VB.Tests.SuitePrograms

Namespace FastRoutingTests
    ' FastRouting.exe as PPS starts it, under Xvfb, on an installation of its own whose NAV2 data set
    ' is the navigation tests' database on the SQL Server stand-in; stopped after 40 seconds (the
    ' program runs until its window is closed).
    <Collection("SuitePrograms")>
    Public Class ProgramTests
        ' J3, J4: the data sets valid at the STD are chosen, the map window opens in normal mode and the
        ' route of the argument is laid from departure over the data set's points.
        <Fact>
        Public Sub StartsFromPpsArgumentsAndBuildsTheRoute()
            Using program = New ProgramRun("065_FastRouting", "FastRouting.exe")
                Dim installation As New PpsInstallation(program, "secret1")
                Dim machine = Path.Combine(program.Folder, "registry", "LocalMachine")
                ProgramRun.WriteRegistryKey(machine, "SOFTWARE\SELNOTIX\8.0\Common\NAV2\1", "Name", "2612", "ConnectionString", NavigationTests.Nav2ConnectionString,
                                            "ValidFrom", Date.Today.AddDays(-3).ToString("yyyy-MM-dd"), "ValidTo", Date.Today.AddDays(25).ToString("yyyy-MM-dd"))
                Dim std = Date.Today.AddDays(1).ToString("yyyyMMdd") & "1200"
                Using p = program.Start("timeout", "40 xvfb-run -a mono """ & program.Exe & """ /ATCADEP/EDDF/ATCDEST/EDDM/FLIGHTLEVEL/350/SCHTIMEDEP/" & std & "/ATCROUTE/FFM_UL975_TABUM_NOSUCH/")
                    Assert.True(p.WaitForExit(90000), "FastRouting was not stopped")
                End Using
                Dim log = File.ReadAllText(Directory.GetFiles(program.Folder, "Fastrouting.log", SearchOption.AllDirectories).Single())
                Assert.Contains("Starting Fastrouting", log)
                Assert.Contains("Route item not found: NOSUCH", log)
                Assert.Contains("Fastrouting started", log)
            End Using
        End Sub
    End Class
End Namespace
