/*
 * Runs flight jobs that call web services registered through WebServiceFactoryFacade at
 * StandIn.Url addresses: runway selection, risk assessment and network-manager flight-plan
 * validation. Other tests write the ICAO flight plan and check the grid MORA warning of a
 * calculated flight. All but the first start from CalculatedFlight.Flight inside an
 * InstalledFlight. A route comes from CreateCustomFlightRoute and gets its waypoints from
 * CalculatedFlight.Calculate; the risk assessment, flight plan and grid MORA steps then read them.
 * The registrations outlast a single test, so the test that registers a service that does not
 * answer sets the answering one back in its finally block.
 */
using System;
using System.Linq;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Tests.DomainASLocation;
using Xunit;

namespace SelnoTix.Tests.DomainASFlight
{
    /// <summary>
    /// Jobs of 036 that call the back-end's services (stubs/ASWebServicesStandIn).
    /// </summary>
    [Collection(Installation.Collection)]
    public class FlightServicesTests
    {
        [Fact]
        public void TheRunwaysOfTheFlightsAirportsComeFromTheRunwayService()
        {
            using (var installed = new InstalledFlight())
            {
                WebServiceFactoryFacade.RegisterRunwaySelectionService(StandIn.Url("RunwaySelectionService"));
                var flight = installed.Flight();
                // The aircraft state comes from an FBO aircraft with a true air speed of 450.
                flight.AircraftState = new SelnoTix.Domain.Aircraft.Entity.EFBOAircraft { Name = "FBO450", TailNumber = "OY-FBO", TrueAirSpeed = 450 }.CreateStateObject();
                var runways = new SelnoTix.Domain.ASFlight.Mediator.MRunwaySelectionManager(installed.Installation.User).GetAllRunways(flight).ToList();
                // Single throws unless exactly one entry belongs to EDDF.
                var departure = runways.Single(r => r.Airport.Identifier == "EDDF");
                // the service's 25C and 07L; NAV2 of the test knows RW25C only
                Assert.Equal(new[] { "RW25C" }, departure.Runways.Select(r => r.Identifier));
                // TOBAK1F is the one SID the service marks as not to be used at the departure
                // airport.
                Assert.Equal(new[] { "TOBAK1F" }, departure.NoUseSids.SelectMany(s => s.Value));
            }
        }
    
        // A recalculation that fails, here on a runway service that does not answer, leaves the flight's runway updates open
        [Fact]
        public void AFailedRunwayRecalculationLeavesRunwayUpdatesUnblocked()
        {
            using (var installed = new InstalledFlight())
            {
                // Points the runway service at an address that gives no answer, so the
                // recalculation below fails.
                WebServiceFactoryFacade.RegisterRunwaySelectionService(StandIn.Url("NoRunwaySelectionService"));
                try
                {
                    var flight = CalculatedFlight.Flight(installed);
                    var manager = new SelnoTix.Domain.ASFlight.Mediator.MRunwaySelectionManager(installed.Installation.User);
                    // Any exception type passes; what matters is the flag checked next.
                    Assert.ThrowsAny<Exception>(() => manager.Recalculate(flight));
                    Assert.False(flight.ShouldRunwayUpdatesBeBlocked);
                }
                finally
                {
                    // Registered again so that later tests in the collection reach a runway
                    // service that answers.
                    WebServiceFactoryFacade.RegisterRunwaySelectionService(StandIn.Url("RunwaySelectionService"));
                }
            }
        }

        [Fact]
        public void ACustomRouteIsCalculatedAndItsWaypointsGetARiskAssessment()
        {
            using (var installed = new InstalledFlight())
            {
                WebServiceFactoryFacade.RegisterRiskAssessmentService(StandIn.Url("RiskAssessmentService"));
                var flight = CalculatedFlight.Flight(installed);
                // Only the route string FFM UL975 TABUM and the texts Custom 1 and Custom are
                // given; the other arguments are null or empty.
                var route = SelnoTix.Domain.ASFlight.ExtensionMethods.FlightRouteExtensionMethods.CreateCustomFlightRoute(flight, "FFM UL975 TABUM", null, null, null, "Custom 1", null, "", "Custom");
                Assert.IsType<SelnoTix.Domain.ASRoute.ECustomFlightRoute>(route);
                Assert.Equal("FFM UL975 TABUM", route.ATCRoute);
                Assert.Equal(350, route.FlightLevel);

                // without the waypoints of a calculation there is nothing to assess
                var refused = SelnoTix.Domain.ASFlight.Mediator.Adapters.RiskAssessment.MRiskAssessmentAdapter.GetRiskAssessmentUri(flight, route, TimeSpan.FromMinutes(30));
                // Before calculation the adapter reports a false Status instead of throwing.
                Assert.False(refused.Status);

                // The calculation fills the route's waypoints, which the second request uses.
                CalculatedFlight.Calculate(flight, route);
                Assert.NotEmpty(route.RouteWaypoints);
                var link = SelnoTix.Domain.ASFlight.Mediator.Adapters.RiskAssessment.MRiskAssessmentAdapter.GetRiskAssessmentUri(flight, route, TimeSpan.FromMinutes(30));
                Assert.True(link.Status, link.Message);
                // The link ends with the flight's embed key as its last query value.
                Assert.EndsWith("embed_key=" + flight.RiskAssessment_Embed_key, link.Value.ToString());
                string pdf = SelnoTix.Domain.ASFlight.Mediator.Adapters.RiskAssessment.MRiskAssessmentAdapter.GetRiskAssessmentPdf(flight, route, TimeSpan.FromMinutes(30));
                // The adapter returns a file path; the file's text must begin with the PDF header,
                // and the file is deleted afterwards.
                Assert.StartsWith("%PDF", System.IO.File.ReadAllText(pdf));
                System.IO.File.Delete(pdf);
            }
        }

        [Fact]
        public void TheNetworkManagerValidatesTheFlightItIsSent()
        {
            using (var installed = new InstalledFlight())
            {
                WebServiceFactoryFacade.RegisterFlightPlanValidationService(StandIn.Url("FlightPlanValidationService"));
                // as the shell sets it (113 Bootstrapper.InitializeDomainServiceLocators)
                SelnoTix.Domain.ASFlight.NMValidationHandling.NMValidationManagerLocator.ValidationManager = new SelnoTix.Domain.ASFlight.NMValidationHandling.NMValidationManager(
                    new SelnoTix.Domain.ASFlight.NMValidationHandling.NMValidationCaller(), 600000);
                var flight = CalculatedFlight.Flight(installed);
                var manager = SelnoTix.Domain.ASFlight.Mediator.Validation.MNMFlightValidationManager.Instance();
                var distance = SelnoTix.Utility.ASUnits.Length.ASLength.Create<SelnoTix.Utility.ASUnits.Length.NauticalMile>(166);
                var time = SelnoTix.Utility.ASUnits.Time.ASTime.Create<SelnoTix.Utility.ASUnits.Time.Minute>(30);

                // The DTO is built from the same arguments as the validation call below.
                var dto = manager.GetDTOFlightLog(flight, 350, flight.DepartureAirport, flight.DestinationAirport, flight.DepartureTime, "FFM UL975 TABUM", "", distance, time, flight.FlightRules);
                Assert.Equal("EDDM", dto.FlightSpecification.DestinationAirport.ICAOCode);
                var result = manager.ValidateFlight(flight, 350, flight.DepartureAirport, flight.DestinationAirport, flight.DepartureTime, "FFM UL975 TABUM", "", distance, time, flight.FlightRules);
                // the stand-in checks the items it was sent: the FBO aircraft has no ICAO type
                Assert.False(result.IsNMValid);
                Assert.Contains(result.NMValidationErrors, e => e.Code == "SYN109");
                // no route, nothing to validate
                Assert.Null(manager.ValidateFlight(flight, 350, flight.DepartureAirport, flight.DestinationAirport, flight.DepartureTime, "", "", distance, time, flight.FlightRules));
            }
        }

        [Fact]
        public void TheCalculatedFlightIsWrittenAsAnICAOFlightPlan()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = CalculatedFlight.Flight(installed);
                var route = SelnoTix.Domain.ASFlight.ExtensionMethods.FlightRouteExtensionMethods.CreateCustomFlightRoute(flight, "FFM UL975 TABUM", null, null, null, "Custom 1", null, "", "Custom");
                flight.FlightRoute = route;
                var log = CalculatedFlight.Calculate(flight, route);
                string fpl = SelnoTix.Domain.ASFlight.ExtensionMethods.FlightLogExtensionMethods.GenerateShortATC(log, false);
                Assert.StartsWith("(FPL-SK123-IS", fpl);
                // The departure aerodrome and the departure time are joined with no separator.
                Assert.Contains("-EDDF1200", fpl);
                // The route string opens with the speed as N and four digits in knots, then the
                // level F350.
                Assert.StartsWith("N0450F350 ", SelnoTix.Domain.ASFlight.ExtensionMethods.FlightLogExtensionMethods.GetAtcRouteString(log));
            }
        }

        // a flight that starts under visual rules (Z) files VFR as its level, also with a forced filing unit and no
        // ATC level from its calculation
        [Fact]
        public void AVfrThenIfrFlightFilesVfrAsItsLevel()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = CalculatedFlight.Flight(installed);
                var route = SelnoTix.Domain.ASFlight.ExtensionMethods.FlightRouteExtensionMethods.CreateCustomFlightRoute(flight, "FFM UL975 TABUM", null, null, null, "Custom 1", null, "", "Custom");
                flight.FlightRoute = route;
                var log = CalculatedFlight.Calculate(flight, route);
                // The rules change only after the calculation, so they affect only how the route
                // string is written.
                flight.FlightRules = new SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules.VFRThenIFRFlightRule();
                flight.ForceFilingFlightLevelUnit = true;
                log.ATCFlightLevel = null;
                Assert.StartsWith("N0180VFR ", SelnoTix.Domain.ASFlight.ExtensionMethods.FlightLogExtensionMethods.GetAtcRouteString(log));
            }
        }

        [Fact]
        public void ACruiseBelowTheGridMoraOfItsCellIsWarned()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = CalculatedFlight.Flight(installed);
                var route = SelnoTix.Domain.ASFlight.ExtensionMethods.FlightRouteExtensionMethods.CreateCustomFlightRoute(flight, "FFM UL975 TABUM", null, null, null, "Custom 1", null, "", "Custom");
                flight.FlightRoute = route;
                var log = CalculatedFlight.Calculate(flight, route);
                // the cell N49 E009 (ANEKI-TABUM at FL350) with a grid MORA of FL400, as NAV2 holds it
                var provider = new SelnoTix.Domain.ASFlight.Mediator.GridMora.MGridMoraDataProvider(new[] { new SelnoTix.NavigationDatabase.Entity.EGridMora(49, 9, "400") });
                var gridMora = new SelnoTix.Domain.ASFlight.Mediator.GridMora.MGridMoraCalculator(flight, log, provider);
                // The check is true before the first calculation.
                Assert.True(gridMora.ShouldPerformGridMoraCalculation(flight, log));
                gridMora.Calculate();
                // The cruise at FL350 lies below the cell's FL400, so the flag is set and the
                // warning text contains 400.
                Assert.True(flight.IsFlightBelowGridMora);
                Assert.Contains("400", flight.GridMoraWarning);
                // unchanged flight, no second calculation
                Assert.False(gridMora.ShouldPerformGridMoraCalculation(flight, log));
            }
        }
    }
}
