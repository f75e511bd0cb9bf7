using System;
using System.IO;
using GalaSoft.MvvmLight.Threading;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.FlightPlanningViewBaseClasses;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Tests.DomainASFlight;
using SelnoTix.Tests.DomainASLocation;
using Xunit;

namespace SelnoTix.Tests.FlightPlanningViewBaseClasses
{
    /// <summary>
    /// The flight commands of the planning screens over 110's controller, as the flight planning module creates them;
    /// the shell's App initializes the dispatcher helper that refreshes them.
    /// </summary>
    [Collection(Installation.Collection)]
    public class CommonCommandsTests
    {
        private static CFlightDataController Controller(InstalledFlight installed)
        {
            DispatcherHelper.Initialize();
            WebServiceFactoryFacade.RegisterCrewBriefingUserService(ASWebServices.StandIn.Url("CrewBriefingUserService"));
            installed.WriteAccountFile("fuel.csv");
            // the account's ATC remarks (none), which the controller reads when a flight log arrives
            File.WriteAllText(Path.Combine(installed.AccountPath, "Assets", "rmk18.csv"), "");
            return new CFlightDataController(installed.Installation.User, "8.0", false) { DisableMainCalulation = true };
        }

        private static void MakeValid(InstalledFlight installed, SelnoTix.Domain.ASFlight.FlightSpecification.EFlightSpecification flight)
        {
            flight.FLTNumber = "SK123";
            flight.AircraftState = new SelnoTix.Domain.Aircraft.Entity.EFBOAircraft { Name = "FBO450", TrueAirSpeed = 450 }.CreateStateObject();
            flight.SetFlightLevel(350, SelnoTix.Domain.ASInterfaces.Enums.EFlightLevelSource.ByUserSelection);
        }

        // A flight is calculated only when it is valid; the forced recalculation also waits while the main
        // calculation is switched off.
        [Fact]
        public void CalculationCommandsNeedAValidFlight()
        {
            using (var installed = new InstalledFlight())
            using (var controller = Controller(installed))
            {
                var flight = installed.Flight();
                controller.FlightSpec = flight;
                var commands = new FlightPlanningCommonCommands(controller);
                Assert.False(commands.CalculateDraftFlightCommand.CanExecute(null));
                Assert.False(commands.RecalculateFlightCommand.CanExecute(null));

                MakeValid(installed, flight);
                Assert.True(commands.CalculateDraftFlightCommand.CanExecute(null));
                Assert.False(commands.RecalculateFlightCommand.CanExecute(null));
                controller.DisableMainCalulation = false;
                Assert.True(commands.RecalculateFlightCommand.CanExecute(null));
                controller.DisableMainCalulation = true;
                commands.Clean();
            }
        }

        // The route analysis needs a flight log besides the route.
        // (A flight log's arrival makes the controller work out the grid MORA, of which the NAV2 data set of the
        // stand-in holds none, so the test stops at this gate.)
        [Fact]
        public void RouteAnalysisNeedsAFlightLog()
        {
            using (var installed = new InstalledFlight())
            using (var controller = Controller(installed))
            {
                var flight = installed.Flight();
                MakeValid(installed, flight);
                flight.FlightRoute = flight.DestinationFlightRouteController.CreateFlightRoute(flight.FlightRules, "DCT FFM UL975 MIQ DCT",
                    SelnoTix.Domain.ASRoute.ExtentionMethods.SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification());
                controller.FlightSpec = flight;
                var commands = new FlightPlanningCommonCommands(controller);
                Assert.False(commands.OpenRouteAnalysisCommand.CanExecute(null));
                commands.Clean();
            }
        }

        // The chart commands are open for a valid flight while the controller is idle; without a calculated
        // flight log no chart is asked for and no file is written.
        [Fact]
        public void ChartCommandsNeedAValidIdleFlight()
        {
            using (var installed = new InstalledFlight())
            using (var controller = Controller(installed))
            {
                var flight = installed.Flight();
                controller.FlightSpec = flight;
                var commands = new FlightPlanningCommonCommands(controller);
                var charts = new[] { commands.ViewDefaultRSChartPackageCommand, commands.ViewDefaultWindTemperatureChartCommand,
                                     commands.ViewSignificantWXChartCommand, commands.ViewCrossSectionChartCommand };
                Assert.All(charts, c => Assert.False(c.CanExecute(null)));

                MakeValid(installed, flight);
                Assert.IsType<FlightDataControllerIdleState>(controller.State);
                Assert.All(charts, c => Assert.True(c.CanExecute(null)));

                string chartsDir = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetUserTempChartsDir().Path;
                int before = Directory.Exists(chartsDir) ? Directory.GetFiles(chartsDir).Length : 0;
                foreach (var chart in charts) chart.Execute(null);
                Assert.Equal(before, Directory.Exists(chartsDir) ? Directory.GetFiles(chartsDir).Length : 0);
                commands.Clean();
            }
        }
    }
}
