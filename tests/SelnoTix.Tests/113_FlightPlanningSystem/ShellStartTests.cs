using System;
using System.IO;
using System.Linq;
using Infrastructure;
using SelnoTix.Domain.Configurations.Entity.Users;
using SelnoTix.Domain.EtopsAreas.Mediator;
using SelnoTix.Domain.RemoteLogging.Manager;
using SelnoTix.Domain.Users;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.WX_NOTAM_Fetcher;
using SelnoTix.Legacy.Connectivity;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Utility.ASIoUtility;
using Xunit;

namespace SelnoTix.Tests.FlightPlanningSystem
{
    /// <summary>
    /// The shell's start without its WPF parts (the bootstrapper's base type is a WPF class, which Mono can't load), in a
    /// domain of its own with the shell's App.config, its back-end endpoints pointed at this run's stand-in.
    /// </summary>
    public class ShellStartTests
    {
        public class Shell : MarshalByRefObject
        {
            public Shell()
            {
                // App's static constructor: the machine's network state
                Network.IsConnected = true;
                // Bootstrapper.InitializeWebServiceFactories: the services that the modules call
                WebServiceFactoryFacade.RegisterAMEXSYService();
                WebServiceFactoryFacade.RegisterPPSToCrewBriefingService();
                WebServiceFactoryFacade.RegisterFlightRegistrationService();
                WebServiceFactoryFacade.RegisterRetrieveScheduledFlightService();
                WebServiceFactoryFacade.RegisterWXDataService();
                WebServiceFactoryFacade.RegisterErrorFeedbackService();
                WebServiceFactoryFacade.RegisterEROPSAltsSpecifierService();
            }

            public string UserInterfaceFolder() => LordeDorettings.GetUserInterfacePersistenceFolder();

            public string[] CallTheBackEnd(string text)
            {
                var user = new EUser(1, new EUserName("pilot1"), "secret1", new EAccount(1, "EKCH", "PPS-DEMO", new ASDirectory(Path.GetTempPath()), false));
                var etops = new MEtopsAreaManager(user);
                using (var amexsy = WebServiceFactoryFacade.GetAMEXSYService())
                using (var registration = WebServiceFactoryFacade.GetFlightRegistrationService(user))
                using (var scheduled = WebServiceFactoryFacade.GetRetrieveScheduledFlightService())
                using (var wx = WebServiceFactoryFacade.GetWXDataService())
                {
                    // 027's tray log upload reports its failure through 088's remote log
                    ASRemoteLogManager.Instance.GetRemoteLogger(typeof(Shell), "pilot1", "PPS-DEMO", "FPS 8").Debug(text);
                    return new[]
                    {
                        string.Join(",", amexsy.GetTestAddressList()),
                        WX_NOTAM_Fetcher.GetAllMetars(),
                        string.Join(",", registration.GetSlimRegisteredFlights(new DateTime(2026, 12, 15), new DateTime(2026, 12, 16)).Select(f => f.CommercialFlightNumber)),
                        scheduled.GetScheduledFlights(user, DateTime.UtcNow, DateTime.UtcNow.AddDays(1)).GetType().Name,
                        wx.GetWXForAptICAO(user, "EDDF"),
                        etops.AddArea(text, new[] { "BIKF" }) + " " + etops.GetAreaNames().Contains(text) + " " + etops.DeleteArea(text),
                    };
                }
            }
        }

        private static readonly Lazy<Shell> s_Shell = new Lazy<Shell>(() =>
            (Shell)StandIn.ProgramDomain("113_FlightPlanningSystem", "FlightPlanningSystem.exe").CreateInstanceAndUnwrap(typeof(Shell).Assembly.FullName, typeof(Shell).FullName));

        // The modules' back-end services as the shell registers them from its settings: 116's AMEXSY dispatch (110, 027),
        // 105's crew-briefing feeds (008's airport weather), 111's registered and scheduled flights, 112's airport weather,
        // 088's error feedback and 086's ETOPS areas (064, 112).
        [Fact]
        public void ModulesReachTheBackEndThroughTheShellsRegistrations()
        {
            string text = "Shell " + Guid.NewGuid();

            string[] answers = s_Shell.Value.CallTheBackEnd(text);

            Assert.Equal("EUCHZMFT", answers[0]);
            Assert.Contains("EDDF 150050Z 24012KT", answers[1]);
            Assert.Contains("DEM101", answers[2]);
            Assert.Equal("ScheduledFlightCollection", answers[3]);
            Assert.Contains("EDDF 150050Z 24012KT", answers[4]);
            Assert.Equal("True True True", answers[5]);
            Assert.Contains(StandIn.Records("errors"), l => l.Contains(";pilot1;PPS-DEMO;") && l.Contains(text));
        }

        // Opening flight planning (112's layouts) and 054's grids keep their settings below the user's application
        // data, in the folder that the shell's settings name.
        [Fact]
        public void ViewsKeepTheirSettingsInTheShellsUserInterfaceFolder()
        {
            string folder = s_Shell.Value.UserInterfaceFolder();

            Assert.Equal(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"SELNOTIX\PPS8\UserInterface"), folder);
            Assert.True(Directory.Exists(folder));
        }
    }
}
