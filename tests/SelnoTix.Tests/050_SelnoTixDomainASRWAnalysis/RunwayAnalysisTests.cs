/*
 * Runway-analysis tests for an installed user's flight from EDDF to EDDM. The facts share the
 * Installation collection, and each opens an InstalledFlight. Flight points the GarneRix service
 * at the StandIn URL before building the flight. Request wraps the flight in an ERWARequest for a
 * given phase, and the managers, generators and adapters consume it. StoreResults writes takeoff
 * and landing limits through the service, so later reads have results to return. InProgram runs
 * APG sign-in code in a fresh application domain whose appSettings point at StandIn, and passes
 * back what it recorded.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using ASConfiguration;
using GarneRixWebService.RunwayAnalysisGarneRixServiceReference;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASRWAnalysis.Adapter;
using SelnoTix.Domain.ASRWAnalysis.Adapter.GarneRix;
using SelnoTix.Domain.ASRWAnalysis.Entity;
using SelnoTix.Domain.ASRWAnalysis.Entity.Aircraft_Extension;
using SelnoTix.Domain.ASRWAnalysis.Entity.GarneRix;
using SelnoTix.Domain.ASRWAnalysis.Entity.Mediator.Adapter;
using SelnoTix.Domain.ASRWAnalysis.Exceptions;
using SelnoTix.Domain.ASRWAnalysis.Manager;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.WebServiceFactory;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Tests.DomainASFlight;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Pressure;
using SelnoTix.Utility.ASUnits.Time;
using Unity;
using Unity.Injection;
using Xunit;
using UIRef = SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference;

namespace SelnoTix.Tests.DomainASRWAnalysis
{
    /// <summary>
    /// Runway analysis for a flight EDDF-EDDM of the installed user (account EDDF), through the GarneRix
    /// runway-analysis service and APG's data and performance services of the stand-in back-end.
    /// </summary>
    [Collection(Installation.Collection)]
    public class RunwayAnalysisTests
    {
        /// <summary>
        /// Fixed weights: takeoff 70000 kg and landing 62000 kg. The provider is the GarneRix type
        /// name; only the phase differs between calls.
        /// </summary>
        private static ERWARequest Request(InstalledFlight installed, EFlightSpecification flight, RunwayAnalysisFlightPhase phase)
        {
            return new ERWARequest
            {
                User = installed.Installation.User,
                FlightSpec = flight,
                FlightPhases = phase,
                ProviderType = MRWAManager.Instance.GetGarneRixProviderTypeName(),
                TakeOffWeight = ASMass.Create<Kilogram>(70000),
                LandingWeight = ASMass.Create<Kilogram>(62000)
            };
        }

        /// <summary>
        /// Registers the service address again on every call, because the unreachable-address fact
        /// replaces the registration after calling this.
        /// </summary>
        private static EFlightSpecification Flight(InstalledFlight installed)
        {
            WebServiceFactoryFacade.RegisterRunwayAnalysisGarneRixService(StandIn.Url("RunwayAnalysisGarneRixService"));
            var flight = installed.Flight();
            // The flight carries the state object of the installed aircraft.
            flight.AircraftState = installed.Aircraft().CreateStateObject();
            return flight;
        }

        /// <summary>What the GarneRix UI wrapper (108) stores for the flight once the user accepts its results.</summary>
        private static void StoreResults(EFlightSpecification flight)
        {
            using (var service = WebServiceFactoryFacade.GetRunwayAnalysisGarneRixService("pilot1", "secret1"))
            {
                // The EDDF limit is 71.5 Tonnes and the EDDM limit 66000 Kilogram. These come back
                // as 71500 kg and 66000 kg in the TLR result.
                service.SetCalculationResult(new AdvancedResultRequest
                {
                    FlightSpecGuid = flight.Gufi,
                    AirportResultList = new[]
                    {
                        new AirportCalculationResult { AirportICAOId = "EDDF", Runway = "25C", Flap = "5", LimitCode = "F", MaxWeight = new Weight { Value = 71.5, Unit = "Tonnes" } },
                        new AirportCalculationResult { AirportICAOId = "EDDM", Runway = "26R", Flap = "30", LimitCode = "S", MaxWeight = new Weight { Value = 66000, Unit = "Kilogram" } }
                    }
                });
            }
        }

        // The shell's user managers make the manager; the licence check (072) refuses the account,
        // so no provider's generator is made and every provider query says no.
        [Fact]
        public void ManagerOfAnUnlicensedAccountHasNoProvider()
        {
            using (var installed = new InstalledFlight())
            {
                var user = installed.Installation.User;
                // The manager is resolved through the user's application instance, the same way
                // the shell resolves it.
                var manager = Assert.IsType<MRWAnalysisManager>(EApplication.UserInstance(user).ResolveManager(typeof(IMRWAnalysisManager)));

                Assert.False(manager.IsAccountLicensedByProvider);
                Assert.Equal("", manager.GetProviderType);
                Assert.False(manager.IsAirportAvailable(null));
                // With no provider, the call returns false and also sets the out value to false.
                Assert.False(manager.TryGetIsRegistered(installed.Aircraft(), out bool registered));
                Assert.False(registered);
                Assert.False(MRWAManager.Instance.IsLicensed(user));
                Assert.False(MRWAManager.Instance.IsAPGLicensed(user));
                Assert.False(MRWAManager.Instance.IsGarneRixLicensed(user));
                Assert.False(MRWAManager.Instance.IsLicensed(null));
                // Fixes the three provider type names in this order: GarneRix, test data, APG.
                Assert.Equal(new[] { "GarneRix", "GarneRixTest", "APG" }, new[] { MRWAManager.Instance.GetGarneRixProviderTypeName(), MRWAManager.Instance.GetAeroTestDataProviderTypeName(), MRWAManager.Instance.GetAPGDataProviderTypeName() });
            }
        }

        // The GarneRix generator keeps the licence check in force and calculates nothing for the account.
        [Fact]
        public void GarneRixGeneratorRefusesAnUnlicensedAccount()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = Flight(installed);
                // Built directly with the account, integrator name and password, bypassing the
                // manager.
                var generator = new EGarneRixRunwayAnalysisGenerator("PPSEDDF", "integrator", "secret", installed.Installation.User);

                Assert.Null(generator.CalculateRunwayAnalysis(Request(installed, flight, RunwayAnalysisFlightPhase.Takeoff)));
                Assert.Null(generator.CalculateTLRRunwayAnalysis(Request(installed, flight, RunwayAnalysisFlightPhase.Landing)));
                Assert.Null(generator.GetReport(Request(installed, flight, RunwayAnalysisFlightPhase.Landing)));
                // The Null phase gives a result object with empty ErrorText, not null like the
                // other calls.
                Assert.Equal("", generator.CalculateRunwayAnalysis(Request(installed, flight, RunwayAnalysisFlightPhase.Null)).ErrorText);
                // The airports of the navigation data
                Assert.True(generator.IsAirportAvailable("EDDF"));
                // An unknown code and a blank code both count as unavailable.
                Assert.False(generator.IsAirportAvailable("ZZZZ"));
                Assert.False(generator.IsAirportAvailable(" "));
            }
        }

        // Takeoff, landing and both go to the service, which queues the flight with its airports.
        [Fact]
        public void CalculationsAreQueuedForTheFlight()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = Flight(installed);
                var request = Request(installed, flight, RunwayAnalysisFlightPhase.TakeoffLanding);

                // All three entry points are expected to queue the same flight: success, "Queued",
                // and the flight's Gufi as FlightId.
                foreach (var result in new[] { MRWAManager.Instance.CalculateRunwayAnalysis(request), MRWAManager.Instance.CalculateTakeoffRunwayAnalysis(request), MRWAManager.Instance.CalculateLandingRunwayAnalysis(request) })
                {
                    Assert.True(result.Success, result.ErrorText);
                    Assert.Equal("Queued", result.Message);
                    Assert.Equal(flight.Gufi.ToString(), result.FlightId);
                }
                // The queued record lists the Gufi, departure and destination, followed by three
                // empty fields.
                Assert.Contains(flight.Gufi + ";EDDF;EDDM;;;", StandIn.Records("rwa-flights"));
                Assert.Contains(StandIn.Records("rwa-status"), r => r.StartsWith(flight.Gufi + ";Queued;takeoff"));
            }
        }

        // Errors come back as the result's text, an empty airport list; nothing is thrown.
        [Fact]
        public void UnreachableServiceGivesErrorText()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = Flight(installed);
                // Port 1 on the loopback address should refuse the connection. Registering after
                // Flight overrides its registration.
                WebServiceFactoryFacade.RegisterRunwayAnalysisGarneRixService("http://127.0.0.1:1/RunwayAnalysisGarneRixService");
                var request = Request(installed, flight, RunwayAnalysisFlightPhase.Takeoff);

                var result = MRWAManager.Instance.CalculateTakeoffRunwayAnalysis(request);
                Assert.False(result.Success);
                Assert.StartsWith("Error connecting to SELNOTIX web service", result.ErrorText);
                Assert.StartsWith("Error connecting", MRWAManager.Instance.GetReport(request).ErrorText);
                // A failed status query yields an empty airport list, not an exception.
                Assert.Empty(new MRWAWebServiceAdapter().GetRunwayAnalysisStatus(request));
            }
        }

        // Once the results are stored, the report, the polled result and the status carry them.
        [Fact]
        public void StoredResultsComeBackAsTakeoffAndLandingLimits()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = Flight(installed);
                var request = Request(installed, flight, RunwayAnalysisFlightPhase.TakeoffLanding);
                MRWAManager.Instance.CalculateRunwayAnalysis(request);
                // Queued but not yet stored: no successful report and no airport status.
                Assert.False(MRWAManager.Instance.GetReport(request).Success);
                Assert.Empty(new MRWAWebServiceAdapter().GetRunwayAnalysisStatus(request));
                StoreResults(flight);

                var tlr = MRWAManager.Instance.CalculateTLRRunwayAnalysis(request);
                Assert.Equal("Completed", tlr.Message);
                Assert.Equal("25C", tlr.Takeoff.SelectedRunway);
                Assert.Equal("5", tlr.Takeoff.TakeOffFlap);
                // 71.5 Tonnes converts to 71500 kg, compared to three decimal places.
                Assert.Equal(71500, tlr.Takeoff.MaxRunwayTakeOffWeight.In<Kilogram>(), 3);
                var landing = Assert.Single(tlr.Landing.LandingAirportResultList);
                Assert.Equal("EDDM", landing.AirportICAOId);
                Assert.Equal(66000, landing.MaxRunwayLandingWeight.In<Kilogram>(), 3);

                var polled = MRWAManager.Instance.GetReport(request);
                Assert.True(polled.Success);
                Assert.Equal("26R", polled.Landing.LandingAirportResultList[0].SelectedRunway);

                // Once results are stored, the status lists both airports in the order they were
                // stored.
                Assert.Equal(new[] { "EDDF", "EDDM" }, new MRWAWebServiceAdapter().GetRunwayAnalysisStatus(request).Select(a => a.Identifier));
            }
        }

        // APG: the data service's report of the flight's departure; its integration stays refused.
        [Fact]
        public void APGReportOfTheDeparture()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = Flight(installed);
                MRWAManager.Instance.CalculateRunwayAnalysis(Request(installed, flight, RunwayAnalysisFlightPhase.TakeoffLanding));
                StoreResults(flight);
                // as the shell registers it (113 Bootstrapper.InitializeWebServiceFactories)
                WebServiceFactoryContainer.WebServiceFactories.RegisterType<IRunwayAnalysisDataServiceFactory, RunwayAnalysisDataServiceFactory>(
                    new InjectionConstructor(new SelnoTix.Foundation.ASWebServices.WebServiceSpecification.WebServiceSpecification { Url = StandIn.Url("RunwayAnalysisDataService"), TimeOut = 60000 }));

                var adapter = new AAPGRunwayAnalysisGeneratorAdapter(installed.Installation.User);
                // The report arrives as bytes and is read as UTF-8 text.
                string report = Encoding.UTF8.GetString(adapter.FetchReport(installed.Installation.User, flight.Gufi, RunwayAnalysisReportType.Departure));

                Assert.False(adapter.IsLicensedAccount);
                Assert.Contains("Departure EDDF", report);
                // The departure report holds only the EDDF limit, rendered as "RWY … FLAP … LIMIT
                // … MAX …". The EDDM runway is absent from it.
                Assert.Contains("RWY 25C FLAP 5 LIMIT F MAX 71.5 Tonnes", report);
                Assert.DoesNotContain("26R", report);
                // A report type with no stored result comes back as an empty byte array.
                Assert.Empty(adapter.FetchReport(installed.Installation.User, flight.Gufi, RunwayAnalysisReportType.Alternate1));
            }
        }

        // The UI wrapper's request carries the flight, its times and the weather; the limits come back as masses.
        [Fact]
        public void RequestForTheGarneRixUI()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = Flight(installed);
                var request = Request(installed, flight, RunwayAnalysisFlightPhase.TakeoffLanding);
                request.FlightTimes = new SelnoTix.Domain.ASRWAnalysis.Adapter.FlightTimes { TimeToDestination = ASTime.Create<Minute>(90), Alternate1Time = ASTime.Create<Minute>(30), Alternate2Time = ASTime.Create<Minute>(45) };
                request.TakeOffWX = new EAirportMetCondition { Pressure = ASPressure.Create<HectoPascal>(1013.4), TemperatureC = 12, WindString = "250/12" };

                var open = OpenGarneRixUITranslator.TranslateRequest(request);

                Assert.Equal(flight.Gufi, open.FlightSpecification.FlightSpecGuid);
                Assert.Equal("EDDM", open.FlightSpecification.DestinationAirport.ICAOCode);
                Assert.Equal("OY-KAA", open.FlightSpecification.Acft.TailNumber);
                // TimeToDestination of 90 minutes gives an ETA 90 minutes after departure.
                Assert.Equal(flight.DepartureTime.AddMinutes(90), open.Times.EstimatedTimeOfArrival);
                Assert.Equal(30, open.Times.Alternate1Time.Value);
                Assert.Equal(45, open.Times.Alternate2Time.Value);
                // 1013.4 hPa arrives as a QNH of 1013, and "250/12" as a wind direction of 250.
                Assert.Equal(1013, open.FlightSpecification.DepartureAirport.Weather.QNH.Value);
                Assert.Equal(250, open.FlightSpecification.DepartureAirport.Weather.WindDirection);
                // LandingWX was not set, so the destination airport has no weather.
                Assert.Null(open.FlightSpecification.DestinationAirport.Weather);

                request.LandingWX = new EAirportMetCondition { Pressure = ASPressure.Create<Pascal>(100000) };
                // A landing pressure of 100000 Pa makes translation fail with FormatException.
                Assert.Throws<FormatException>(() => OpenGarneRixUITranslator.TranslateRequest(request));
                request.FlightSpec = null;
                // Assert.Throws matches the exact type, so a null FlightSpec must raise a plain
                // Exception, not a subclass.
                Assert.Throws<Exception>(() => OpenGarneRixUITranslator.TranslateRequest(request));
            }
        }

        // Of several limits the smaller stands; any unit but kilograms and tonnes is pounds.
        [Fact]
        public void WeightsFromTheGarneRixUI()
        {
            // 70 t is 70000 kg, and 68000 kg is smaller, so it takes over. 160000 lb is about
            // 72575 kg, so 68000 kg stays.
            var limit = OpenGarneRixUITranslator.GetMaxMass(null, new UIRef.Weight { Value = 70, Unit = UIRef.WeightUnit.Tonnes });
            limit = OpenGarneRixUITranslator.GetMaxMass(limit, new UIRef.Weight { Value = 68000, Unit = UIRef.WeightUnit.Kilogram });
            limit = OpenGarneRixUITranslator.GetMaxMass(limit, new UIRef.Weight { Value = 160000, Unit = UIRef.WeightUnit.Pound });

            Assert.Equal(68000, limit.In<Kilogram>(), 3);
            // A pound weight converts without loss: 1000 lb reads back as 1000 lb.
            Assert.Equal(1000, OpenGarneRixUITranslator.GetMass(new UIRef.Weight { Value = 1000, Unit = UIRef.WeightUnit.Pound }).In<Pound>(), 3);
            Assert.Throws<ArgumentNullException>(() => OpenGarneRixUITranslator.GetMass(null));
        }

        // The integrator signs in for the account at the address of the program's settings; a new proxy signs
        // in anew; the service's refusal of the account's name is the authentication failure.
        [Fact]
        public void APGProxySignsInForTheAccount()
        {
            // Indices hold the user name, the first token, the token read again,
            // AlternativeProxy's URL, and the token read after that URL. The first two tokens must
            // match; the last must differ.
            var profile = (string[])InProgram(SignIn);
            Assert.Equal("integrator", profile[0]);
            Assert.NotEmpty(profile[1]);
            Assert.Equal(profile[1], profile[2]);
            Assert.StartsWith(StandIn.Url(""), profile[3]);
            Assert.NotEqual(profile[1], profile[4]);
            // The exception type crosses domains as its full name, a string, and is compared as
            // text.
            Assert.Equal(typeof(ASRWAnalysisAuthentificationFailedException).FullName, InProgram(SignInWithoutName));
        }

        /// <summary>
        /// Runs the callback in a program whose settings point the APG service at the stand-in and gives back what it
        /// left as "result". A program of its own each time: once the generated settings are read, Mono takes the
        /// application settings from the host's file again.
        /// </summary>
        private static object InProgram(CrossAppDomainDelegate callback)
        {
            // A unique file per run sets PerfSVCServiceEndpointAddress to the StandIn PerfSVC URL.
            string config = Path.Combine(Path.GetTempPath(), "apg-" + Guid.NewGuid().ToString("N") + ".config");
            File.WriteAllText(config, "<configuration><appSettings><add key=\"PerfSVCServiceEndpointAddress\" value=\"" + StandIn.Url("MobilePerform4/PerfSVC.asmx") + "\" /></appSettings></configuration>");
            var program = AppDomain.CreateDomain("APG", null, new AppDomainSetup { ApplicationBase = Path.GetDirectoryName(typeof(RunwayAnalysisTests).Assembly.Location), ConfigurationFile = config });
            try
            {
                // DoCallBack runs the static method inside the new domain. The result travels back
                // through the domain's data slot.
                program.DoCallBack(callback);
                return program.GetData("result");
            }
            finally
            {
                // Unload and delete run even when the callback throws.
                AppDomain.Unload(program);
                File.Delete(config);
            }
        }

        private static void SignIn()
        {
            var proxy = new APGSafeProxy("PPSEDDF", "integrator", "secret");
            var profile = proxy.CustomerProfile;
            // Read after the profile and before AlternativeProxy's URL is touched.
            string again = proxy.CustomerProfile.User_Token;
            string url = proxy.AlternativeProxy.Url;
            AppDomain.CurrentDomain.SetData("result", new[] { profile.User_Name, profile.User_Token, again, url, proxy.CustomerProfile.User_Token });
        }

        private static void SignInWithoutName()
        {
            try
            {
                // A blank account name. If nothing throws, no result is set, and InProgram returns
                // null.
                _ = new APGSafeProxy(" ", "integrator", "secret").CustomerProfile;
            }
            catch (Exception e)
            {
                AppDomain.CurrentDomain.SetData("result", e.GetType().FullName);
            }
        }

        // Without APG's performance data of the tail there are no flaps and no contamination options.
        [Fact]
        public void AircraftWithoutAPGDataHasNoFlaps()
        {
            using (var installed = new InstalledFlight())
            {
                var aircraft = installed.Aircraft();
                var user = installed.Installation.User;

                // The aircraft has no APG performance data, so it has no flap configurations, and
                // contamination lookup fails with a null out value.
                Assert.Empty(aircraft.TakeoffFlapsConfigurations(user));
                Assert.False(aircraft.TryGetContaminationOptions(user, out var options));
                Assert.Null(options);
            }
        }

        // A job takes only plausible weather of the request; the wind is read from "direction/speed".
        [Fact]
        public void JobTakesPlausibleWeather()
        {
            var request = new ERunwayAnalysisRequest(null, null, RunwayAnalysisFlightPhase.Takeoff, 15, null, default, 150);
            var job = new ERunwayAnalysisJobSpecification();
            // Only the request's weather is copied into the job. The job is not added to the
            // request's AnalysisJobs.
            job.SetMeterologicalConditions(request);

            Assert.Equal(15, job.TemperatureInCelcius);
            // Temperature 15 is kept. Wind is left null, and pressure falls back to the standard
            // value.
            Assert.Null(job.WindSpeedInKnots);
            Assert.Equal(ASPressure.StandardPressure, job.Pressure);
            Assert.Equal(new[] { 1 }, job.ContaminationOptions);
            Assert.Empty(request.AnalysisJobs);

            var met = new EAirportMetCondition { WindString = "270/15" };
            // "270/15" splits into 270 degrees and 15 knots. An unparsable speed, as in "/x",
            // reads as 0.
            Assert.Equal(270, met.WindDirection.Degree, 6);
            Assert.Equal(15, met.WindSpeed);
            Assert.Equal(0, new EAirportMetCondition { WindString = "/x" }.WindSpeed);
        }

        [Fact]
        public void FQDNStartsWithTheHostName()
        {
            Assert.StartsWith(System.Net.Dns.GetHostName(), MRWAManager.GetFQDN());
        }
    }
}
