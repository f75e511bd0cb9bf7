Imports Map
Imports PPSData.FastroutingData
Imports SelnoTix.Business.Configuration
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.Legacy
Imports SelnoTix.VB.Tests.FastroutingSharedData
Imports SelnoTix.VB.Tests.SuitePrograms

Namespace MapTests
    ' The map's basic data as FastRouting's main form loads it (map.LoadStam) for a user of an account of
    ' its own on the installation: the account's PPSStam.dat in its configuration folder, the company
    ' configuration (CorporateSettings.xml beside it, the web configurations of a stand-in back-end),
    ' and the FastRouting settings stored for the user (005's FastRoutingSettings: HKCU
    ' Software\SELNOTIX\Legacy\AS\AppVars, FASTROUTING_*), which the load fills in where they are empty.
    <Collection(InstalledSuite.Name)>
    Public Class MapStamTests
        Implements IClassFixture(Of BackEnd)

        Private ReadOnly StandIn As BackEnd

        Public Sub New(ByVal backEnd As BackEnd)
            StandIn = backEnd
        End Sub

        ' The FIRs to avoid come from the configuration; the home path options (flat field 54:
        ' the fields count on across the file's lines) and the chart options (field 85: TACAN routes,
        ' FIRs, grid MORA; no airway labels) from the file.
        <Fact>
        Public Sub StamFileAndConfigurationGiveTheStartData()
            Dim account As New LegacyPPSAccount(9, "XSTM", True, "Stam Air", New SelnoTix.Utility.ASIoUtility.ASDirectory(Path.Combine(Installation.SharedFolder, "XSTM")))
            Dim user As New LegacyPPSUser(9, "XSTM" & Guid.NewGuid().ToString("N"), "pw", account, True)
            Dim folder = Directory.CreateDirectory(PPS2CBSettings.CompanyConfigurationDir(account)).FullName
            File.WriteAllText(Path.Combine(folder, "CorporateSettings.xml"),
                              "<CorporateSettings><SettingsDivision Name=""Features""><Setting Key=""AvoidFIRCommaSeparated"" Value=""EDGG,LFFF""/></SettingsDivision></CorporateSettings>")
            Dim fields = Enumerable.Repeat("0", 110).ToArray()
            fields(54) = """HOMEPATH ADEP"""
            fields(85) = """FGT"""
            File.WriteAllLines(Path.Combine(folder, "PPSStam.dat"), Enumerable.Range(0, 11).Select(Function(i) String.Join(",", fields.Skip(i * 10).Take(10))))
            WebServiceFactoryFacade.RegisterTokenService(StandIn.Url("TokenService"))
            Config.Initialize(New ConfigurationPrerequisites(New DirectoryInfo(Installation.SharedFolder), StandIn.Url("WebConfigurations"), New DirectoryInfo(Path.Combine(folder, "cache"))))
            ' The settings that the load reads and fills in are emptied through their own store first (a
            ' second handle on its registry key would leave the store's own handle unreadable under Mono),
            ' and put back after.
            Dim settings = {"CreateInitDep", "LoadTACANRoutes", "DrawFIR", "DrawGridMora", "DrawAWYLabels", "ShowWaypointInfo", "DistCalcMethod", "MapAreaBuffer", "MaxDepDestAwyDist",
                            "UseNATTracks", "CDR2Closed", "UseLowerAwyNearDest", "MaxRouteDistFactor", "MaxCourseDiff", "STARARRStopDistance", "ARRStopDistance"}.Select(Function(n) GetType(FastRoutingSettings).GetProperty(n))
            ' The start data that the load sets are the map's shared state: the other map tests draw with them.
            Dim loaded = {"AvoidFIR", "UseHomepath", "CreateInitDep", "LoadTacanRoutes", "LoadFIR", "DrawFIR", "ShowAirwayLabels", "ShowWaypointInfo", "DistCalcMethod",
                             "GCRouteDistanceBuffer", "MaxDepDestAirwayDist", "LoadNAT", "CDR2Closed", "AutorouteUseLowerAwysNearDest", "AutorouteMaxRouteDistFactor",
                             "AutorouteMaxCourseDiff", "AutorouteStarArrDist", "AutorouteArrDist", "NewStoredRoutes"}.Select(Function(n) GetType(StartData).GetProperty(n))
            Dim stored = settings.Concat(loaded).ToDictionary(Function(p) p, Function(p) p.GetValue(Nothing))
            For Each setting In settings
                setting.SetValue(Nothing, "")
            Next
            Try
                MapTests.NewMap()
                Dim map As New clsMap(user)
                map.LoadStam()
                Assert.Equal("EDGG LFFF", StartData.AvoidFIR)
                Assert.True(StartData.UseHomepath)
                Assert.True(StartData.CreateInitDep)
                Assert.True(StartData.LoadTacanRoutes)
                Assert.True(StartData.DrawFIR)
                Assert.True(ViewHandler.CurrentView.DrawFIR)
                Assert.True(ViewHandler.LoadGRIDMora)
                Assert.False(StartData.ShowAirwayLabels)
            Finally
                For Each pair In stored
                    pair.Key.SetValue(Nothing, pair.Value)
                Next
                Config.ResetUserConfiguration(New User(user.UserNameString, user.Password, New Account(account.ICAO_ID)))
                Directory.Delete(account.Path.Path, True)
            End Try
        End Sub
    End Class
End Namespace
