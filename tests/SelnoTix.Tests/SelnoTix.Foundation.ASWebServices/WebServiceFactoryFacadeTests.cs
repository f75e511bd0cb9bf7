using System;
using System.Data;
using System.IO;
using System.Linq;
using System.ServiceModel;
using System.Text;
using System.Threading.Tasks;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Interfaces.WebConfigurations;
using SelnoTix.Foundation.ASWebServices.WebServiceFactory;
using Xunit;

namespace SelnoTix.Tests.ASWebServices
{
    [Collection("WebServiceFactories")]
    public class WebServiceFactoryFacadeTests
    {
        [Fact]
        public void ControlPanelGivesTheGroupSettingsOfTheUsersGroup()
        {
            WebServiceFactoryFacade.RegisterControlPanelService(StandIn.Url("ControlPanelService"));
            using (var service = WebServiceFactoryFacade.GetControlPanelService())
            {
                DataTable settings = service.GetGroupInfo("dispatch1", "secret3").Tables[0];

                Assert.Equal(new object[] { "CARGOGROUP", "*.csv", "" }, settings.Rows.Cast<DataRow>().Single().ItemArray);
                Assert.Equal("", service.ValidatePassword("dispatch1", "wrong"));
            }
        }

        [Fact]
        public void CrewBriefingUserGivesTheRightsOfAKnownUserOnly()
        {
            WebServiceFactoryFacade.RegisterCrewBriefingUserService(StandIn.Url("CrewBriefingUserService"));
            using (var service = WebServiceFactoryFacade.GetCrewBriefingUserService())
            {
                var user = service.GetCBUser("admin1", "secret2");

                Assert.True(user.UserAdminRights && user.CompanySettingsAdminRights);
                Assert.Equal("Jonas Lind", user.UserFirstName + " " + user.UserLastName);
                Assert.Null(service.GetCBUser("admin1", "secret1"));
            }
        }

        [Fact]
        public void CustomerCodesAreRefusedByTheLicenceServer()
        {
            WebServiceFactoryFacade.RegisterCustomerCodeService(StandIn.Url("CustomerCodeService"));
            using (var service = WebServiceFactoryFacade.GetCustomerCodeService())
                Assert.Throws<FaultException>(() => service.GetCustomerCodes("PPS-DEMO"));
        }

        [Fact]
        public async Task TokenServiceIssuesATokenForANamedUser()
        {
            WebServiceFactoryFacade.RegisterTokenService(StandIn.Url("TokenService"));
            using (var service = WebServiceFactoryFacade.GetTokenService())
            {
                var token = await service.GetToken("pilot1", "secret1");

                Assert.StartsWith("pilot1:", Encoding.UTF8.GetString(Convert.FromBase64String(token.AccessToken)));
                Assert.Null(await service.GetToken("", ""));
            }
        }

        [Fact]
        public void ErrorFileSentInChunksIsSavedWhole()
        {
            WebServiceFactoryFacade.RegisterErrorFeedbackService(StandIn.Url("ErrorFeedbackService"));
            using (var service = WebServiceFactoryFacade.GetErrorFeedbackService())
            {
                long errorId = service.GetErrorId("pilot1", "Demo", "host", "Crash", "text", "FPS v. 1");
                service.SendErrorFile(errorId, Convert.ToBase64String(Encoding.ASCII.GetBytes("first ")));
                service.SendErrorFile(errorId, Convert.ToBase64String(Encoding.ASCII.GetBytes("second")));

                Assert.True(service.SaveErrorFileToDatabase(errorId, "crash.log"));
                Assert.Equal("first second", File.ReadAllText(Path.Combine(StandIn.Folder, "data", "records", "errorfile_" + errorId + "_crash.log")));
                Assert.False(service.SaveErrorFileToDatabase(errorId, "crash.log"));
            }
        }

        [Fact]
        public void WebConfigurationsTellWhetherAContractChangedSinceADate()
        {
            WebServiceFactoryFacade.RegisterWebConfigurationsService(StandIn.Url("WebConfigurations"));
            var service = WebServiceFactoryFacade.GetWebConfigurationsService();
            var context = new PrinterContext { LastUpdatedDate = new DateTime(2026, 2, 1, 0, 0, 0, DateTimeKind.Utc) };

            Assert.True(service.GetChanges(null, context).HasChanges);
            context.LastUpdatedDate = new DateTime(2026, 4, 1, 0, 0, 0, DateTimeKind.Utc);
            Assert.False(service.GetChanges(null, context).HasChanges);
            context.ContractName = "NoSuchContract";
            Assert.True(service.GetChanges(null, context).IsError);
        }

        [Fact]
        public void RunwayAnalysisIsReachedThroughTheSuitesFacade()
        {
            WebServiceFactoryFacade.RegisterRunwayAnalysisGarneRixService(StandIn.Url("RunwayAnalysisGarneRixService"));
            using (var service = WebServiceFactoryFacade.GetRunwayAnalysisGarneRixService("pilot1", "secret1"))
            {
                var init = service.GetValuesInitilzeGarneRixUI(new global::GarneRixWebService.RunwayAnalysisGarneRixServiceReference.StatusRequest { FlightSpecGuid = Guid.NewGuid() });

                Assert.Equal("SLX/GRX-STANDIN", init.AirlineIcao + "/" + init.GarneRixSystemCode);
            }
        }

        [Fact]
        public void RegisterWithoutUrlOrAppSettingFailsAndGetThenFails()
        {
            WebServiceFactoryContainer.WebServiceFactories = new Unity.UnityContainer();

            var missing = Assert.Throws<Exception>(() => WebServiceFactoryFacade.RegisterCrewBriefingUserService());
            Assert.Equal("The URL for the CrewBriefingUser Service is missing", missing.Message);
            Assert.ThrowsAny<Exception>(() => WebServiceFactoryFacade.GetCrewBriefingUserService());
        }

        [Fact]
        public void ProgramSettingsFromTheStandInsFragmentReachEveryService()
        {
            string config = Path.Combine(Path.GetTempPath(), "aswebservices-" + Guid.NewGuid().ToString("N") + ".config");
            string settings = config + ".appSettings.config";
            File.WriteAllText(settings, File.ReadAllText(Path.Combine(StandIn.RepoRoot, "stubs", "ASWebServicesStandIn", "appSettings.config")).Replace("127.0.0.1:8740/", "127.0.0.1:" + StandIn.Port + "/"));
            File.WriteAllText(config, "<configuration><appSettings file=\"" + settings + "\" /></configuration>");
            var program = AppDomain.CreateDomain("Program", null, new AppDomainSetup { ApplicationBase = Path.GetDirectoryName(typeof(WebServiceFactoryFacadeTests).Assembly.Location), ConfigurationFile = config });
            try
            {
                program.DoCallBack(RegisterFromSettings);
                Assert.StartsWith("Connected", (string)program.GetData("reply"));
            }
            finally
            {
                AppDomain.Unload(program);
                File.Delete(config);
                File.Delete(settings);
            }
        }

        private static void RegisterFromSettings()
        {
            WebServiceFactoryFacade.RegisterCrewBriefingUserService();
            WebServiceFactoryFacade.RegisterCustomerCodeService();
            WebServiceFactoryFacade.RegisterTokenService();
            WebServiceFactoryFacade.RegisterErrorFeedbackService();
            WebServiceFactoryFacade.RegisterWebConfigurationsService();
            WebServiceFactoryFacade.RegisterRunwayAnalysisGarneRixService();
            WebServiceFactoryFacade.RegisterControlPanelService();
            using (var service = WebServiceFactoryFacade.GetControlPanelService())
                AppDomain.CurrentDomain.SetData("reply", service.TestConnect());
        }

        private class PrinterContext : IWebConfigurationsContext
        {
            public string ChangesSubPath => "/api/updated-since";
            public string ContractName { get; set; } = "PrinterSettingsContract";
            public DateTime LastUpdatedDate { get; set; }
            public string SubPath => "/api/pps/printer/configuration";
            public string SubPathWithEnvelope => "/api/pps/printer";
            public string UpdatePath => "/api/pps/printer/import";
        }
    }
}
