using System;
using System.Linq;
using SelnoTix.Domain.ASEnrouteTerrainAnalysis;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.FlightPlanning.ViewModel;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Tests.DomainASFlight;
using SelnoTix.Tests.DomainASLocation;
using Xunit;

namespace SelnoTix.Tests.FlightPlanning
{
    /// <summary>
    /// The driftdown and risk assessment pages of a flight EDDF FFM UL975 TABUM EDDM in the load sheet
    /// tests' aircraft that the PPS calculation stand-in calculated (its main log leaves each waypoint's temperature
    /// and grid MORA empty: given here), over the back-end's stand-ins.
    /// </summary>
    [Collection(Installation.Collection)]
    public class CalculatedFlightTests
    {
        private static CFlightDataController Controller(InstalledFlight installed, bool calculated = true)
        {
            WebServiceFactoryFacade.RegisterCrewBriefingUserService(StandIn.Url("CrewBriefingUserService"));
            installed.WriteAccountFile("fuel.csv");
            installed.WriteAccountFile(System.IO.Path.Combine("Assets", "rmk18.csv"));
            var flight = CalculatedFlight.Flight(installed);
            flight.AircraftState = LoadSheetTests.LoadedAircraft().CreateStateObject();
            var route = SelnoTix.Domain.ASFlight.ExtensionMethods.FlightRouteExtensionMethods.CreateCustomFlightRoute(flight, "FFM UL975 TABUM", null, null, null, "Custom 1", null, "", "Custom");
            flight.FlightRoute = route;
            var controller = new CFlightDataController(installed.Installation.User, "8.0", false) { DisableMainCalulation = true };
            controller.FlightSpec = flight;
            if (!calculated) return controller;
            controller.FlightLog = CalculatedFlight.Calculate(flight, route);
            foreach (var waypoint in controller.FlightLog.Waypoints)
            {
                waypoint.Temperature = "-54";
                waypoint.GridMora = "50";
            }
            return controller;
        }

        // The analysis of the flight's driftdown airports is the flight's report; the page closes and tells the
        // analysis' result, and the flight takes the analysis' take-off limit.
        [Fact]
        public void TheDriftdownAnalysisOfTheFlightIsItsReport()
        {
            using (var installed = new InstalledFlight())
            {
                WebServiceFactoryFacade.RegisterEnrouteTerrainAnalysisService(StandIn.Url("EnrouteTerrainAnalysisService"));
                var controller = Controller(installed);
                var flight = controller.FlightSpec;
                flight.DriftdownAirportList = new[] { "EDDF", "EDDM" }.Select(installed.Airport).ToList();
                var model = new DriftdownViewModel(controller) { WindowVisible = true };

                Assert.True(model.ExecuteDriftdownCommand.CanExecute(null));
                model.ExecuteDriftdownCommand.Execute(null);

                Assert.False(model.WindowVisible);
                Assert.True(model.IsCalculatedWithSuccees, flight.EnrouteTerrainAnalysisReport.Error);
                Assert.StartsWith("EnrouteTerrain Analysis completed successfully", flight.EnrouteTerrainAnalysisReport.GetMessage(EnrouteTerrainAnalysisResultMessageTypes.Message));
                Assert.True(flight.TakeOffMassLimitEnrouteTerrainAnalysis.BaseValue > 0);
            }
        }

        // The risk assessment page opens the assessment's session of the calculated route; a route that was not
        // calculated has nothing to assess, and the page refuses to open.
        [Fact]
        public void TheRiskAssessmentPageOpensTheSessionOfTheCalculatedRoute()
        {
            using (var installed = new InstalledFlight())
            {
                WebServiceFactoryFacade.RegisterRiskAssessmentService(StandIn.Url("RiskAssessmentService"));
                var page = new RiskAssessmentWebViewModel();
                Assert.ThrowsAny<Exception>(() => page.OpenRiskAssessment(Controller(installed, false)));
                Assert.Null(page.RiskAssessmentSessionUri);

                var controller = Controller(installed);
                page.OpenRiskAssessment(controller);
                Assert.EndsWith("embed_key=" + controller.FlightSpec.RiskAssessment_Embed_key, page.RiskAssessmentSessionUri.ToString());
            }
        }
    }
}
