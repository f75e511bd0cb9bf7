Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.Domain.ASFlight.Entity.FlightLog
Imports SelnoTix.Domain.ASFlight.FlightLog
Imports SelnoTix.Domain.ASFlight.FlightSpecification
Imports SelnoTix.NavigationDatabase.Entity
Imports SelnoTix.VB.Tests.SuitePrograms

Namespace FlightUpload
    ' A computed flight of the installed user (093's installation: account "London Air", user LONanna) as the
    ' crew-briefing uploaders get it from 110: SK123 EGLL-EDDM on a direct route with its FBO aircraft, and the
    ' flight log with the calculation's main log, recalc and route files. The stand-in back-end of the test
    ' class knows the user, as the crew-briefing back end knows the users of its accounts.
    Public Class ComputedFlight
        Public Shared ReadOnly Departure As New DateTime(2026, 12, 20, 7, 30, 0)

        ' The user's crew-briefing login, in the stand-in's users.txt of the class.
        Public Shared Sub AddUser(ByVal backEnd As BackEnd)
            Dim user = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.CurrentUser
            Dim account = user.CurrentAccount
            For Each password In {SelnoTix.Legacy.PPS2CBSettings.Password(account), user.Password}.Distinct()
                File.AppendAllText(Path.Combine(backEnd.DataFolder, "users.txt"), vbLf & String.Join(";", SelnoTix.Legacy.PPS2CBSettings.Username(account), password, account.Name, "Lone", "Anna", "false", "false", "Ops") & vbLf)
            Next
            ' as the shell starts (113 App.xaml.cs): the company configuration of the web configurations service
            WebServiceFactoryFacade.RegisterTokenService(backEnd.Url("TokenService"))
            Dim sharedFolder = New DirectoryInfo(FastroutingSharedData.Installation.SharedFolder)
            ' the company's files of the account: corporate settings with no division, PPS station data all zero (written
            ' each time: another class of the installation may have left a ppsstam.dat of its own that lacks fields)
            Dim configuration = Directory.CreateDirectory(Path.Combine(sharedFolder.FullName, user.CurrentAccount.ICAO_ID, "Configuration")).FullName
            ' (written only when it differs, and through 042's lock helper: the configuration of an earlier test
            ' reads both files in the background)
            Dim corporate = Path.Combine(configuration, "CorporateSettings.xml")
            Dim locks As New SelnoTix.Utility.ASIoUtility.FileLockHelper.FileLockHelper()
            If Not File.Exists(corporate) OrElse File.ReadAllText(corporate) <> "<CorporateSettings></CorporateSettings>" Then Assert.True(locks.WaitForFileLockAndWrite(corporate, "<CorporateSettings></CorporateSettings>"))
            Dim fields = Enumerable.Repeat("0", SelnoTix.Business.Configuration.Providers.PPSStamDataProvider.PPSStamDataFields.ReferenceAirport + 1)
            Assert.True(locks.WaitForFileLockAndWrite(Path.Combine(configuration, "ppsstam.dat"), String.Join(vbCrLf, fields.Select(Function(f, i) New With {f, i}).GroupBy(Function(x) x.i \ 10).Select(Function(g) String.Join(",", g.Select(Function(x) x.f))))))
            SelnoTix.Business.Configuration.Config.Initialize(New SelnoTix.Business.Configuration.ConfigurationPrerequisites(sharedFolder, backEnd.Url("WebConfigurations"), sharedFolder.CreateSubdirectory("cache")))
            ' as a program starts: nothing read before of the user's company configuration
            RemoveUser()
            SelnoTix.Utility.MelneVo.MelneVoLocator.Helper = New SelnoTix.Utility.MelneVo.MelneVo()
            SelnoTix.Domain.ASRoute.FlightRouteController.FlightRouteControllerFactoryLocator.ControllerFactory = New SelnoTix.Domain.ASRoute.FlightRouteController.FlightRouteControllerFactory()
        End Sub

        ' The user's company configuration is read anew by the next class.
        Public Shared Sub RemoveUser()
            Dim user = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.CurrentUser
            SelnoTix.Business.Configuration.Config.ResetUserConfiguration(New SelnoTix.Business.Configuration.User(user.UserNameString, user.Password, New SelnoTix.Business.Configuration.Account(user.CurrentAccount.ICAO_ID)))
        End Sub

        Public Shared Function Airport(ByVal icao As String, ByVal iata As String, ByVal lat As Double, ByVal lon As Double) As EAirport
            Return New EAirport(New EPoint(0, lat, lon, "", "", icao, icao, "", "", icao), True, "120", SelnoTix.NavigationDatabase.Interfaces.AirportTypeEnum.AIRPORT, "80", True, iata)
        End Function

        Public Shared Function Flight(Optional ByVal withRoute As Boolean = True) As EFlightSpecification
            Dim user = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.CurrentUser
            Dim spec As New EFlightSpecification(user, Guid.Empty)
            Dim aircraft As New SelnoTix.Domain.Aircraft.Entity.EFBOAircraft With {.Name = "FBO450", .TailNumber = "OY-FBO", .TrueAirSpeed = 450}
            CType(aircraft.Type, SelnoTix.Domain.Aircraft.EAircraftType).MaxTakeOffMass = SelnoTix.Utility.ASUnits.ASMass.ASMass.Create(Of SelnoTix.Utility.ASUnits.ASMass.Kilogram)(79000)
            spec.AircraftState = aircraft.CreateStateObject()
            spec.FLTNumber = "SK123"
            spec.ATCCallsign = "SKY123"
            spec.DepartureTime = Departure
            If withRoute Then spec.FlightRoute = New SelnoTix.Domain.ASRoute.ECustomFlightRoute(Airport("EGLL", "LHR", 51.4775, -0.4614), Airport("EDDM", "MUC", 48.3538, 11.7861), Nothing, "DCT")
            Return spec
        End Function

        ''' <summary>The log of the flight with its files; the ETOPS section and FMS codes as given.</summary>
        Public Shared Function Log(ByVal spec As EFlightSpecification, ByVal ParamArray mainlogLines As String()) As EFlightLog
            Dim mainlog = String.Join(vbNewLine, {"<MAINLOG>", "@@PPSNAME London Air", "@@UNIQUE " & spec.UniqueId.ToString(), "@@FLT SK123", "@@FLTID SK123",
                                                  "@@STD " & Departure.ToString("yyyyMMddHHmm"), "@@DEP EGLL", "@@DEST EDDM"}.Concat(mainlogLines).Concat({"@@STARTFLT", "DEP;EGLL", "DEST;EDDM", "FLT;SK123", "@@ENDFLT", "<\MAINLOG>"}))
            Dim recalc = String.Join(",", {"VER002", "SKY123", "London Air", "FBO450", "DCT", "350", "9000", "120", "2012200730", "497", "EGLLEDDM", "C", "OY-FBO", "B738",
                                           "12000", "41000", "800", "20", "300", "18", "0", "410", "497", "0", "66", "0", "30", "30", "5200", "0", "0", "0", "74000", "62000"}) & vbCrLf &
                         "0,0,EGLL,51.4775,-0.4614,0,83,120" & vbCrLf & "497,0,EDDM,48.3538,11.7861,0,1487,130" & vbCrLf
            Dim route = "VER003" & vbCrLf &
                        "1,""EGLL"",0,0,0,0,0,0,0,0,0,""DCT"",51.4775,-0.4614,0,0,0,0,450,450,2400,5200,1200,0,9000,497,66,0,0" & vbCrLf &
                        "2,""EDDM"",0,0,0,0,66,2640,110,497,0,""DCT"",48.3538,11.7861,0,497,66,110,450,450,2400,0,1200,0,6360,0,0,0,0" & vbCrLf
            Return New EFlightLog With {.Parrent = spec, .MainLogContent = New ELegacyFlightLogContent(mainlog, recalc, route)}
        End Function

        ''' <summary>
        ''' The flight log as 036 parses the calculation's main log (that of stubs/PPSCalculationStandIn for the flight:
        ''' 497 NM in 66 min at 450 kt).
        ''' </summary>
        Public Shared Function Parsed(ByVal spec As EFlightSpecification) As EFlightLog
            Dim codes = {"CBFLGHTLOG PPS", "FLTID SK123", "UNIQUE " & spec.UniqueId.ToString(), "UNIQUEID " & spec.UniqueId.ToString(), "DEP EGLL", "DEST EDDM", "STD 0730", "ACFT FBO450",
                         "WU LBS", "DISTDEST 0497", "DISTALT1 0000", "DISTALT2 0000", "DISTDALT 0000", "TIMEDEST 0106", "TIMEALT1 0000", "TIMEALT2 0000", "TIMEDALT 0000",
                         "TIMETAXI 0000", "TIMECONT 0003", "TIMEFINAL 0030", "TIMEEXTRA 0000", "TIMEMIN 0139", "TIMEACT 0139", "FUELDEST 2640", "FUELTAXI 0000",
                         "FUELCONT 0132", "FUELALT1 0000", "FUELALT2 0000", "FUELDALT 0000", "FINALRESERVE 1200", "FUELEXTRA 0000", "FUELCOMP 0000", "QZHOLDINGFUEL 0000",
                         "DESTMINFUEL 3972", "DESTMAXFUEL 3972", "ACTFUEL 3972", "FUELLDG 1332", "ATCID SKY123", "ATCDEP EGLL", "ATCDEST EDDM", "ATCSPEED N0450", "ATCFL F350",
                         "ATCEET 0106", "ATCEET2 EDMM0040", "ATCENDU 0139", "ROUTEKEY EGLL-EDDM", "AVERAGEWIND 0", "GL GL: 0000", "DESTGL 0", "CLIMB CLIMB: 0 NM IN 0:00 HRS", "DESCENT DESCENT: 0 NM IN 0:00 HRS"}
            Dim mainlog = String.Join(vbCrLf, {"<MAINLOG>", "FLIGHT LOG"}.Concat(codes.Select(Function(c) "@@" & c)).Concat(
                {"@@STARTROUTE", "DCT", "@@ENDROUTE", "@@STARTWAYPOINTS", "0;EGLL;350;0;0;0;0;;;0;;;51.4775;-0.4614;0;0;0;;450;450;2400;;;;3972",
                 "1;EDDM;350;0;0;0;66;;;497;;;48.3538;11.7861;0;497;66;;450;450;2400;;;;1332", "@@ENDWAYPOINTS", "@@STARTFLT", "DEP;EGLL", "DEST;EDDM", "FLT;SK123", "@@ENDFLT", "<\MAINLOG>"}))
            Dim log As SelnoTix.Domain.ASInterfaces.EntityInterfaces.IFlightLog = Nothing
            Assert.True(New SelnoTix.Domain.ASFlight.MFlightLogParser().DoParse(mainlog, spec, spec.FlightRoute, log))
            Return CType(log, EFlightLog)
        End Function

        ''' <summary>
        ''' The flight log of the flight as the PPS calculation (stubs/PPSCalculationStandIn, in the test host's "PPS Calculation")
        ''' calculates it, on an FLT input of its direct route written out here: spoken to by files, as Mono keeps named
        ''' semaphores inside one process.
        ''' </summary>
        Public Shared Function Calculated(ByVal spec As EFlightSpecification) As EFlightLog
            Using process As New SelnoTix.Domain.ASFlight.Mediator.FPPSProcess(SelnoTix.Domain.ASFlight.FlightCalculation.EFlightCalculationType.Main)
                Assert.True(process.Launch(Path.Combine(Path.GetDirectoryName(GetType(ComputedFlight).Assembly.Location), "PPS Calculation")))
                Try
                    Dim id = Guid.NewGuid()
                    Dim fltFile = Path.Combine(process.GetInputDataDir().Name, "Flight.flt")
                    File.WriteAllText(fltFile, String.Join(vbCrLf, "DEP;EGLL", "DEST;EDDM", "DOF;20261220", "STD;0730", "FL;350", "FLT;SK123", "ATCCALLSIGN;SKY123",
                                                           "CBUSER;London Air", "ACFT;FBO450", "ATC;DCT", "FBOTRUEAIRSPEED;450", "UNIQUEID;" & spec.UniqueId.ToString(),
                                                           "STARTCOMPLETEROUTEPATH;", "0;W;EE;EGLL;51.4775;-0.4614;EGLL;EGTT;DCT;0;350",
                                                           "1;W;EE;EDDM;48.3538;11.7861;EDDM;EDMM;DCT;0;350", "ENDCOMPLETEROUTEPATH;"), Text.Encoding.Unicode)
                    Dim outputDir = process.GetOutputDataDirName(id.ToString()).Name
                    Assert.True(process.SendPPSCommand("Action;CalculateFlight" & vbCrLf & "InputDataFile;" & fltFile & vbCrLf & "OutputDataDir;" & outputDir & vbCrLf))
                    Assert.True(process.WaitForSignal(60, id))
                    ' its output files as 036 reads them (the main log's parse asks the NAV data for its airports, which is not installed here)
                    Return New EFlightLog With {.Parrent = spec, .MainLogContent = New SelnoTix.Domain.ASFlight.Mediator.Adapters.MFlightFileContentLoader().GetFlightFileContent(New SelnoTix.Utility.ASIoUtility.ASDirectory(outputDir))}
                Finally
                    process.Kill()
                End Try
            End Using
        End Function
    End Class
End Namespace
