/*
 * Tests saving, loading, listing, and sharing draft flight plans against a fresh NAV2
 * installation. xUnit builds a new instance for each test, so each test gets its own installation
 * and temporary folder from the field initializers. The constructor then writes the account's
 * configuration files and registers the application instance, route controller factory, token
 * service, and configuration before any command runs. Dispose resets the user configuration, then
 * removes the installation and the folder.
 */
using System;
using System.IO;
using System.Linq;
using SelnoTix.Business.Configuration;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.DraftFlight;
using SelnoTix.Domain.DraftFlight.Entity;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.Foundation.ASMapiMailClient;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Tests.BusinessConfiguration;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASRoute.FlightRouteController;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.NavigationDataManager;
using Xunit;

namespace SelnoTix.Tests.DraftFlight
{
    [Collection(Installation.Collection)]
    public class DraftFlightTests : IDisposable
    {
        /// <summary>
        /// Field initializers run before the constructor body, so the installation exists when the
        /// constructor reads its AccountPath and SharedPath.
        /// </summary>
        private readonly Installation installation = Nav2.Install();
        /// <summary>
        /// A new GUID per instance keeps each test's drafts apart from earlier runs and other
        /// tests.
        /// </summary>
        private readonly string folder = Path.Combine(Path.GetTempPath(), "p034", Guid.NewGuid().ToString("N"));

        public DraftFlightTests()
        {
            Directory.CreateDirectory(folder);
            Directory.CreateDirectory(Path.Combine(installation.AccountPath, "FlightPlanDataset"));
            var configuration = Directory.CreateDirectory(Path.Combine(installation.AccountPath, "Configuration")).FullName;
            // A minimal corporate settings file with an empty Features division.
            File.WriteAllText(Path.Combine(configuration, "CorporateSettings.xml"), "<CorporateSettings><SettingsDivision Name=\"Features\"/></CorporateSettings>");
            File.WriteAllText(Path.Combine(configuration, "ppsstam.dat"), ConfigurationSourcesTests.StamFile(ConfigurationSourcesTests.StamFields()));
            // as the shell does at startup (113 App.xaml.cs)
            SelnoTix.Legacy.EApplicationAccessor.SetApplicationInstance(ASConfiguration.EApplication.Instance);
            FlightRouteControllerFactoryLocator.ControllerFactory = new FlightRouteControllerFactory();
            WebServiceFactoryFacade.RegisterTokenService(StandIn.Url("TokenService"));
            Config.Initialize(new ConfigurationPrerequisites(new DirectoryInfo(installation.SharedPath), StandIn.Url("WebConfigurations"),
                Directory.CreateDirectory(Path.Combine(installation.SharedPath, "cache"))));
        }

        public void Dispose()
        {
            var user = installation.User;
            // Resets the configuration for the installation's user under account EDDF, while the
            // installation still exists.
            Config.ResetUserConfiguration(new User(user.UserNameString, user.Password, new Account("EDDF")));
            installation.Dispose();
            Directory.Delete(folder, true);
        }

        [Fact]
        public void DraftIsSavedLoadedBackAndListedAsRecent()
        {
            var spec = new EFlightSpecification(installation.User, Guid.NewGuid());
            spec.ATCCallsign = "DLH123";
            spec.DepartureTime = Nav2.ValidTime;
            var airports = AirportManager.GetInstance(Nav2.ValidTime, installation.User);
            spec.DepartureAirport = airports.GetAirportByICAO("EDDF");
            spec.DestinationAirport = airports.GetAirportByICAO("EDDM");
            var path = Path.Combine(folder, "draft.fplx");

            Assert.Equal(ESaveCommandReturnType.NoError, new MSaveFlightplanCommand(spec, path, DraftFlightStatus.Ready, "check fuel").Execute());
            // The draft just saved must be the first entry in the recent list.
            Assert.Equal(path, MRecentDraftFlightManager.Instance.GetRecentDraftFlights().First().FullPath);

            // The load command returns the flight specification and gives back the saved note and
            // status through meta.
            var loaded = (EFlightSpecification)new MLoadFlightplanCommand(installation.User, path).Execute(out EDraftFlightMetaData meta);
            Assert.Equal("check fuel", meta.DraftFlightNote);
            Assert.Equal(DraftFlightStatus.Ready, meta.Status);
            Assert.Equal("DLH123", loaded.ATCCallsign);
            Assert.Equal(spec.DepartureTime, loaded.DepartureTime);
            Assert.Equal("EDDF-EDDM", loaded.DepartureAirport.Identifier + "-" + loaded.DestinationAirport.Identifier);
        }

        [Fact]
        public void SharedDraftIsWrittenToTheOutboxWithItsAttachment()
        {
            var path = Path.Combine(folder, "EDDF-EGLL.fplx");
            File.WriteAllText(path, "<draft/>");
            // Snapshot of the outbox's existing message folders (empty if there is no outbox yet),
            // so the share's new folder can be found by difference.
            var before = Directory.Exists(MapiMailMessage.OutboxFolder) ? Directory.GetDirectories(MapiMailMessage.OutboxFolder) : new string[0];

            new MShareFlightplanCommand(path).Execute();

            // Single also asserts that the share wrote exactly one message folder.
            var sent = Directory.GetDirectories(MapiMailMessage.OutboxFolder).Except(before).Single();
            Assert.Contains("Subject: EDDF-EGLL", File.ReadAllText(Path.Combine(sent, "message.txt")));
            Assert.Equal("<draft/>", File.ReadAllText(Path.Combine(sent, "EDDF-EGLL.fplx")));
            // Removes the message so it can't be taken for a later run's new folder.
            Directory.Delete(sent, true);
        }
    }
}
