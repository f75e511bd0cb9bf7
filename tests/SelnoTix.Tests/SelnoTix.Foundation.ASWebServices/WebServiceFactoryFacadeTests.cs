/*
 * Checks that WebServiceFactoryFacade registers its services from appSettings. The StandIn
 * appSettings fragment is copied with its loopback port rewritten to this run's port and
 * referenced from a minimal config file. That file then becomes the configuration of a new
 * AppDomain. RegisterFromSettings runs inside that domain, registers the services, calls
 * TestConnect on the control panel service and hands the reply back through the domain's data
 * slot.
 */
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
        public void ProgramSettingsFromTheStandInsFragmentReachEveryService()
        {
            string config = Path.Combine(Path.GetTempPath(), "aswebservices-" + Guid.NewGuid().ToString("N") + ".config");
            string settings = config + ".appSettings.config";
            File.WriteAllText(settings, File.ReadAllText(Path.Combine(StandIn.RepoRoot, "stubs", "ASWebServicesStandIn", "appSettings.config")).Replace("127.0.0.1:8740/", "127.0.0.1:" + StandIn.Port + "/"));
            File.WriteAllText(config, "<configuration><appSettings file=\"" + settings + "\" /></configuration>");
            // Configuration is read per domain, so a new domain makes the facade read these
            // settings rather than the test host's.
            var program = AppDomain.CreateDomain("Program", null, new AppDomainSetup { ApplicationBase = Path.GetDirectoryName(typeof(WebServiceFactoryFacadeTests).Assembly.Location), ConfigurationFile = config });
            try
            {
                program.DoCallBack(RegisterFromSettings);
                // GetData returns what SetData stored inside that domain; the reply must begin
                // with "Connected".
                Assert.StartsWith("Connected", (string)program.GetData("reply"));
            }
            finally
            {
                // The domain is left to the process's end: unloading it can crash Mono's runtime later.
                File.Delete(config);
                File.Delete(settings);
            }
        }

        /// <summary>
        /// Runs in the program domain, so every registration lands in that domain's static
        /// container and not in the test host's.
        /// </summary>
        private static void RegisterFromSettings()
        {
            WebServiceFactoryFacade.RegisterCrewBriefingUserService();
            WebServiceFactoryFacade.RegisterCustomerCodeService();
            WebServiceFactoryFacade.RegisterTokenService();
            WebServiceFactoryFacade.RegisterErrorFeedbackService();
            WebServiceFactoryFacade.RegisterWebConfigurationsService();
            WebServiceFactoryFacade.RegisterRunwayAnalysisGarneRixService();
            WebServiceFactoryFacade.RegisterControlPanelService();
            // The using block disposes the service once its reply has been stored.
            using (var service = WebServiceFactoryFacade.GetControlPanelService())
                AppDomain.CurrentDomain.SetData("reply", service.TestConnect());
        }
    }
}
