/*
 * Drives Config and its Web API sources end to end. Before each test, the token service URL is
 * registered in the static factory container. The Config tests then write an SLX account folder
 * holding CorporateSettings.xml and ppsstam.dat, and call Config.Initialize. GetConfiguration
 * layers corporate settings, the Web API and stam data for each user, and hands back the same
 * object until ResetUserConfiguration. Each test therefore resets in a finally block. The other
 * tests exercise WebApiSettingsRetriever's update check and the offline cache behind
 * AddWebApiPrinterConfigurations.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading.Tasks;
using Microsoft.Extensions.Configuration;
using SelnoTix.Business.Configuration;
using SelnoTix.Business.Configuration.Providers.WebAPISettingsProvider;
using SelnoTix.Configuration.Contracts.PPS.Printer;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Tests.ASWebServices;
using Xunit;

namespace SelnoTix.Tests.BusinessConfiguration
{
    /// <summary>
    /// Config and its Web API sources, reached through the stand-in back-end (token service and
    /// configuration API); the token service is registered in the one static factory container.
    /// </summary>
    [Collection("WebServiceFactories")]
    public class ConfigTests
    {
        static string TempFolder()
        {
            // A fresh GUID folder per call keeps tests from reading one another's files. The N
            // format gives the GUID without hyphens.
            var dir = Path.Combine(Path.GetTempPath(), "p059", Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        /// <summary>
        /// Every option set uses account SLX and the same two lifetimes of one hour and 24 hours.
        /// Only the credentials, endpoint and cache folder vary between tests.
        /// </summary>
        static WebApiSettingsOptions Options(string user, string password, string endPoint, string cacheFolder) =>
            new WebApiSettingsOptions(new User(user, password, new Account("SLX")), endPoint, TimeSpan.FromHours(1), cacheFolder, TimeSpan.FromHours(24));

        /// <summary>
        /// A shared PPS8 folder whose account SLX holds CorporateSettings.xml and ppsstam.dat, the
        /// first setting keys that the Web API and ppsstam.dat give as well.
        /// </summary>
        static User InitializeForAccount(string userName, string password, string routeDatabaseLocking)
        {
            // The token service is registered before Config.Initialize runs.
            WebServiceFactoryFacade.RegisterTokenService(StandIn.Url("TokenService"));
            var shared = TempFolder();
            var configuration = Directory.CreateDirectory(Path.Combine(shared, "SLX", "Configuration")).FullName;
            // The routeDatabaseLocking argument goes into the Features division so callers can
            // vary it between initialisations. FontSize 99 and AvoidFIR LFFF are there to be
            // overridden by later sources.
            File.WriteAllText(Path.Combine(configuration, "CorporateSettings.xml"),
                "<CorporateSettings><SettingsDivision Name=\"Features\">" +
                $"<Setting Key=\"RouteDatabaseLocking\" Value=\"{routeDatabaseLocking}\"/></SettingsDivision>" +
                "<SettingsDivision Name=\"Printing\"><Setting Key=\"Landscape:FontSize\" Value=\"99\"/></SettingsDivision>" +
                "<SettingsDivision Name=\"StamData\"><Setting Key=\"AvoidFIR\" Value=\"LFFF\"/></SettingsDivision></CorporateSettings>");
            File.WriteAllText(Path.Combine(configuration, "ppsstam.dat"), ConfigurationSourcesTests.StamFile(ConfigurationSourcesTests.StamFields()));
            // Each call reinitialises the static Config with a new shared folder. This is what
            // lets the reset test swap the locking value.
            Config.Initialize(new ConfigurationPrerequisites(new DirectoryInfo(shared), StandIn.Url("WebConfigurations"), new DirectoryInfo(TempFolder())));
            return new User(userName, password, new Account("SLX"));
        }

        [Fact]
        public void AUsersConfigurationLayersCorporateSettingsWebApiAndStamDataLaterOverridingEarlier()
        {
            // Layering, traced: the corporate Landscape:FontSize of 99 gives way to 8, and
            // AvoidFIR LFFF gives way to EDDF,EDDM from ppsstam.dat. The corporate locking value 0
            // survives as false.
            var user = InitializeForAccount("pilot1", "secret1", "0");
            try
            {
                var configuration = Config.GetConfiguration(user);

                Assert.False(configuration.Features.RouteDatabaseLockingBool);
                Assert.Equal(8, configuration.Printing.Landscape.FontSize);
                Assert.Equal(96, configuration.Printing.PriceOffer.PageWidthChar);
                Assert.Equal(new[] { 6, 12, 18 }, configuration.ScheduledFlightPlanning.UploadHoursTimeSpanList.Select(h => h.Hours));
                Assert.Equal("EDDF,EDDM", configuration.StamData.AvoidFIR);
                // A second call for the same user returns the very same instance, so the
                // configuration is held per user.
                Assert.Same(configuration, Config.GetConfiguration(user));
            }
            finally
            {
                // Reset in finally because Config is static and shared with the other tests in the
                // collection.
                Config.ResetUserConfiguration(user);
            }
        }

        [Fact]
        public void ResetDropsTheUsersConfigurationSoTheNextOneIsReadAfresh()
        {
            var user = InitializeForAccount("admin1", "secret2", "0");
            // This instance is read while locking is 0. It keeps false even after the reset and
            // the reinitialisation with 1.
            var first = Config.GetConfiguration(user);
            Config.ResetUserConfiguration(user);
            InitializeForAccount("admin1", "secret2", "1");
            try
            {
                Assert.False(first.Features.RouteDatabaseLockingBool);
                // Only a fresh GetConfiguration after the reset sees the new value and binds true.
                Assert.True(Config.GetConfiguration(user).Features.RouteDatabaseLockingBool);
            }
            finally
            {
                Config.ResetUserConfiguration(user);
            }
        }

        [Fact]
        public async Task RetrieverLoadsWithTheIssuedTokenThenAsksTheApiWhetherTheSettingsChanged()
        {
            WebServiceFactoryFacade.RegisterTokenService(StandIn.Url("TokenService"));
            var received = new List<PrinterSettingsContract>();
            var retriever = new WebApiSettingsRetriever<PrinterSettingsContract>(Options("pilot1", "secret1", StandIn.Url("WebConfigurations"), TempFolder()), "/api/pps/printer/configuration", received.Add);
            // Counts the updated-since records so far, so that only the records this test causes
            // are compared.
            int checks = StandIn.Records("updatedsince").Length;

            // The first check loads the settings once through the callback, with page width 132,
            // and still reports SettingsStillValid.
            Assert.Equal(UpdateCheckResult.SettingsStillValid, await retriever.CheckForUpdates());
            Assert.Equal(132, Assert.Single(received).LandscapePrinter.PageWidthChar);
            // The second check delivers nothing new, so received still holds a single item.
            Assert.Equal(UpdateCheckResult.SettingsStillValid, await retriever.CheckForUpdates());
            Assert.Single(received);
            // Across both checks, exactly one updated-since query reached the API, and it was
            // recorded with the user and the contract type.
            Assert.Equal("pilot1;PrinterSettingsContract;False", StandIn.Records("updatedsince").Skip(checks).Single());
        }

        [Fact]
        public async Task AnAccountWithoutSettingsGivesNoDataAndNoTokenFailsTheCheck()
        {
            WebServiceFactoryFacade.RegisterTokenService(StandIn.Url("TokenService"));
            var received = new List<PrinterSettingsContract>();
            var cargo = new WebApiSettingsRetriever<PrinterSettingsContract>(Options("dispatch1", "secret3", StandIn.Url("WebConfigurations"), TempFolder()), "/api/pps/printer/configuration", received.Add);
            var noToken = new WebApiSettingsRetriever<PrinterSettingsContract>(Options("", "", StandIn.Url("WebConfigurations"), TempFolder()), "/api/pps/printer/configuration", received.Add);

            // dispatch1 has no settings on the API: the check reports UpdateInitiated but hands
            // nothing to the callback.
            Assert.Equal(UpdateCheckResult.UpdateInitiated, await cargo.CheckForUpdates());
            // Empty credentials get no token, so the check reports CheckFailed before any settings
            // arrive.
            Assert.Equal(UpdateCheckResult.CheckFailed, await noToken.CheckForUpdates());
            Assert.Empty(received);
        }

        [Fact]
        public void WhenTheApiIsUnreachableTheOfflineCacheGivesTheLastSettings()
        {
            WebServiceFactoryFacade.RegisterTokenService(StandIn.Url("TokenService"));
            var cache = TempFolder();
            // Binding to port 0 lets the system choose a free port. Stopping the listener leaves
            // an address that nothing answers on.
            var free = new TcpListener(IPAddress.Loopback, 0);
            free.Start();
            var unreachable = "http://127.0.0.1:" + ((IPEndPoint)free.LocalEndpoint).Port;
            free.Stop();

            // online and offline share one cache folder and are built in that order, so offline
            // can serve what online stored. empty has a folder of its own and nothing to fall back
            // on.
            var online = new ConfigurationBuilder().AddWebApiPrinterConfigurations(Options("pilot1", "secret1", StandIn.Url("WebConfigurations"), cache)).Build();
            var offline = new ConfigurationBuilder().AddWebApiPrinterConfigurations(Options("pilot1", "secret1", unreachable, cache)).Build();
            var empty = new ConfigurationBuilder().AddWebApiPrinterConfigurations(Options("pilot1", "secret1", unreachable, TempFolder())).Build();
            // The providers are disposed straight after Build, and the assertions read the values
            // loaded during Build.
            foreach (var provider in new[] { online, offline, empty }.SelectMany(r => r.Providers).OfType<IDisposable>())
                provider.Dispose();

            Assert.Equal("66", online["Printing:Portrait:PageLengthLines"]);
            Assert.Equal("66", offline["Printing:Portrait:PageLengthLines"]);
            // An unreachable API with an empty cache yields no keys at all.
            Assert.Empty(empty.AsEnumerable());
        }

        [Fact]
        public void WhenTheApiGivesNoSettingsTheOfflineCacheGivesTheLastSettings()
        {
            WebServiceFactoryFacade.RegisterTokenService(StandIn.Url("TokenService"));
            var cache = TempFolder();

            var online = new ConfigurationBuilder().AddWebApiPrinterConfigurations(Options("pilot1", "secret1", StandIn.Url("WebConfigurations"), cache)).Build();
            // dispatch1 gets no settings from the API. Because the cache folder is shared, it
            // still reads the 66 stored by pilot1's build.
            var noContent = new ConfigurationBuilder().AddWebApiPrinterConfigurations(Options("dispatch1", "secret3", StandIn.Url("WebConfigurations"), cache)).Build();
            foreach (var provider in new[] { online, noContent }.SelectMany(r => r.Providers).OfType<IDisposable>())
                provider.Dispose();

            Assert.Equal("66", noContent["Printing:Portrait:PageLengthLines"]);
        }
    }
}
