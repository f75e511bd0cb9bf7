/*
 * Drives the scheduled-flight loader and the auto-upload manager factory against a freshly
 * installed NAV data set. The first test writes the account's folders, corporate settings and
 * ppsstam.dat by hand. It then initialises the configuration and the application singletons before
 * creating the loader. One flight is converted twice, failing first on its destination airport and
 * then, with a known destination, on its aircraft. The test resets the user configuration
 * afterwards.
 */
using System;
using System.IO;
using System.Linq;
using PPSStamDataFields = SelnoTix.Business.Configuration.Providers.PPSStamDataProvider.PPSStamDataFields;
using ASConfiguration;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.FlightSpecificationErrorHandling;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASUploadScheduleFlight.Entity;
using SelnoTix.Domain.ASUploadScheduleFlight.Manager;
using SelnoTix.Business.Configuration;
using SelnoTix.Domain.ASRoute.FlightRouteController;
using SelnoTix.Domain.Crew;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.NavigationDataManager;
using Xunit;

namespace SelnoTix.Tests.UploadScheduleFlight
{
    /// <summary>
    /// Tests in the shared installation collection run one after another, so the global
    /// configuration they set does not overlap between them.
    /// </summary>
    [Collection(Installation.Collection)]
    public class FlightScheduleLoaderTests
    {
        // A scheduled flight becomes a flight specification of the user: STA before STD moves to the
        // next day, the airports come from the NAV data set; an unknown airport ends it with the airports
        // error, an aircraft the user does not have ends it at the aircraft.
        [Fact]
        public void ScheduledFlightBecomesAFlightSpecificationUpToItsAircraft()
        {
            using (var installation = Nav2.Install())
            {
                Directory.CreateDirectory(Path.Combine(installation.AccountPath, "Assets"));
                Directory.CreateDirectory(Path.Combine(installation.AccountPath, "FlightPlanDataset"));
                File.WriteAllText(Path.Combine(Directory.CreateDirectory(Path.Combine(installation.AccountPath, "Configuration")).FullName, "CorporateSettings.xml"),
                    "<CorporateSettings><SettingsDivision Name=\"Features\"><Setting Key=\"LocalTime\" Value=\"0\"/></SettingsDivision></CorporateSettings>");
                // Every field up to ReferenceAirport is "0", and the file holds them ten to a
                // comma-separated line; 25 fields, for example, would give lines of 10, 10 and 5
                // values.
                var fields = Enumerable.Repeat("0", (int)PPSStamDataFields.ReferenceAirport + 1).ToArray();
                File.WriteAllText(Path.Combine(installation.AccountPath, "Configuration", "ppsstam.dat"),
                    string.Join("\r\n", fields.Select((f, i) => (f, i)).GroupBy(x => x.i / 10).Select(g => string.Join(",", g.Select(x => x.f)))));
                WebServiceFactoryFacade.RegisterTokenService(StandIn.Url("TokenService"));
                // Configuration is initialised against the installation's shared folder, with the
                // cache as a folder inside it.
                Config.Initialize(new ConfigurationPrerequisites(new DirectoryInfo(installation.SharedPath), StandIn.Url("WebConfigurations"),
                    Directory.CreateDirectory(Path.Combine(installation.SharedPath, "cache"))));
                SelnoTix.Legacy.EApplicationAccessor.SetApplicationInstance(EApplication.Instance);
                // as the program's start sets it
                FlightRouteControllerFactoryLocator.ControllerFactory = new FlightRouteControllerFactory();
                var loader = new MFlightScheduleLoader(installation.User);
                var std = Nav2.ValidTime;
                // STA is 01:00 on STD's date, and XXXX is not in the NAV data.
                var flight = new EScheduledFlightAuto("", Guid.NewGuid()) { Flt = "DEM1", Acft = "OY-NONE", Dep = "EDDF", Dest = "XXXX", Std = std, Sta = std.Date.AddHours(1) };
                var error = new FlightSpecificationErrorResult();

                // An unknown airport is reported through a null return and the error result, not
                // through an exception.
                Assert.Null(loader.ToFlightSpec(flight, ref error, null));
                Assert.True(error.ErrorOccurred);
                Assert.Equal(FlightSpecificationErrorCode.Airports, error.ErrorCode);

                flight.Dest = "EDDM";
                error = new FlightSpecificationErrorResult();
                // Once the airports resolve, a missing aircraft throws, yet the ref error result
                // is still filled with the Aircraft code.
                var e = Assert.Throws<Exception>(() => loader.ToFlightSpec(flight, ref error, null));
                Assert.EndsWith("Unable to find aircraft: OY-NONE", e.Message);
                Assert.Equal(FlightSpecificationErrorCode.Aircraft, error.ErrorCode);
                // Replaces the user configuration with one for a plain EDDF account once the
                // loader has run.
                Config.ResetUserConfiguration(new User(installation.User.UserNameString, installation.User.Password, new Account("EDDF")));
            }
        }

        // The unattended upload's manager set: its managers are the user's, the default aircraft
        // configuration one for a user's upload.
        [Fact]
        public void AutoUploadManagerSetServesTheUser()
        {
            using (var installation = Nav2.Install())
            {
                // An empty acconfig.csv is enough for the default aircraft configuration manager
                // to be created.
                File.WriteAllText(Path.Combine(installation.AccountPath, "acconfig.csv"), string.Empty);
                var owner = EApplication.UserInstance(installation.User);
                var factory = new MAutoUploadManagerFactory();

                // For a user's owner the factory hands out the default aircraft configuration
                // manager with upload type USER, and a crew manager holding the very User instance
                // of the installation.
                var configuration = Assert.IsType<MFlightDefaultAircraftConfigurationManager>(factory.CreateFlightDefaultAircraftConfigurationManager(owner));
                Assert.Equal(PPSCalcUploadType.USER, configuration.UploadType);
                Assert.Same(installation.User, Assert.IsType<MCrewManager>(factory.CreateCrewManager(owner)).User);
            }
        }
    }
}
