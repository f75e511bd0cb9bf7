using System;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRWAnalysis.Entity;
using SelnoTix.Domain.ASRWAnalysis.Manager;
using SelnoTix.FlightPlanning.ViewModel;
using SelnoTix.FlightPlanning.ViewModel.RunwayAnalysis;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Tests.DomainASFlight;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Pressure;
using Xunit;

namespace SelnoTix.Tests.FlightPlanning
{
    /// <summary>
    /// Runway analysis of a flight EDDF-EDDM in B737 of the installed user (account EDDF, which holds no runway
    /// analysis licence). The session view models are WPF types and do not load here; their requests (RWARequestFactory)
    /// and their data controller (110's CRunwayAnalysisDataController) do.
    /// </summary>
    [Collection(Installation.Collection)]
    public class RunwayAnalysisTests
    {
        private static CFlightDataController Flight(InstalledFlight installed)
        {
            WebServiceFactoryFacade.RegisterCrewBriefingUserService(StandIn.Url("CrewBriefingUserService"));
            installed.WriteAccountFile("fuel.csv");
            var controller = new CFlightDataController(installed.Installation.User, "8.0", false);
            controller.FlightSpec = installed.Flight();
            controller.FlightSpec.AircraftState = ((SelnoTix.Domain.Aircraft.EAircraft)installed.Aircraft()).CreateStateObject();
            return controller;
        }

        // Calculate: a session's request for its airport's weather goes to the GarneRix service, which queues the
        // flight with its airports (the provider is reached behind the account's licence, as its generator hands on).
        [Fact]
        public void TheSessionsRequestIsQueuedForTheFlight()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = Flight(installed);
                WebServiceFactoryFacade.RegisterRunwayAnalysisGarneRixService(StandIn.Url("RunwayAnalysisGarneRixService"));
                var weather = new EAirportMetCondition { Pressure = ASPressure.Create<HectoPascal>(1013), TemperatureC = 12, WindString = "250/12" };

                var request = RWARequestFactory.GetRWARequest(flight, new MetConditions { TakeOffMetCondition = weather }, RunwayAnalysisFlightPhase.Takeoff, MRWAManager.Instance.GetGarneRixProviderTypeName());
                Assert.Null(request.FlightTimes.ActualTime);
                Assert.Equal(0, request.FlightTimes.Alternate1Time.BaseValue);
                Assert.Same(weather, request.TakeOffWX);
                Assert.Null(request.LandingWX);

                var result = MRWAManager.Instance.CalculateRunwayAnalysis(request);
                Assert.True(result.Success, result.ErrorText);
                Assert.Equal("Queued", result.Message);
                Assert.Contains(flight.FlightSpec.Gufi + ";EDDF;EDDM;;;", StandIn.Records("rwa-flights"));
            }
        }

        // TLR: each limit of the report's request is the lower of its own and the other's, less or plus the trip fuel;
        // a runway analysis limit of the flight counts among them.
        [Fact]
        public void TheTakeoffAndLandingReportTakesTheLowerLimits()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = Flight(installed);
                flight.FlightSpec.TakeOffMassLimitStructural = ASMass.Create<Kilogram>(70000);
                flight.FlightSpec.LandingMassLimitStructural = ASMass.Create<Kilogram>(62000);

                var request = RWARequestFactory.GetTLRRequest(flight, new MetConditions(), RunwayAnalysisFlightPhase.TakeoffLanding, "GarneRix");
                Assert.Equal(62000, request.TakeOffWeightLimit.In<Kilogram>(), 3);
                Assert.Equal(62000, request.LandingWeightLimit.In<Kilogram>(), 3);

                flight.FlightSpec.TakeOffMassLimitRunwayAnalysis = ASMass.Create<Kilogram>(60000);
                request = RWARequestFactory.GetTLRRequest(flight, new MetConditions(), RunwayAnalysisFlightPhase.TakeoffLanding, "GarneRix");
                Assert.Equal(60000, request.TakeOffWeightLimit.In<Kilogram>(), 3);
                Assert.Equal(60000, request.LandingWeightLimit.In<Kilogram>(), 3);
            }
        }

        // Session data: the weights to analyse lie between the type's empty mass and its limits; the
        // takeoff alternate's session always analyses the maximum landing weight; the calculation state is told once
        // per change.
        [Fact]
        public void TheSessionsWeightsLieWithinTheAircraftsLimits()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = Flight(installed);
                var type = flight.Aircraft.Type;
                ASMass empty = type.EmptyWetMass, takeoff = type.MaxTakeOffMass, landing = type.MaxLandingMass;
                type.EmptyWetMass = ASMass.Create<Kilogram>(45000);
                type.MaxTakeOffMass = ASMass.Create<Kilogram>(79000);
                type.MaxLandingMass = ASMass.Create<Kilogram>(66000);
                try
                {
                    var session = new CRunwayAnalysisDataController(flight, RunwayAnalysisFlightPhase.Landing, "T/O Alternate");

                    Assert.Equal(45000, session.MinimumLandingWeight.In<Kilogram>(), 3);
                    Assert.Equal(79000, session.MaximumTakeoffWeight.In<Kilogram>(), 3);
                    session.LandingWeight = ASMass.Create<Kilogram>(60000);
                    Assert.Equal(60000, session.LandingWeight.In<Kilogram>(), 3);
                    session.UseMaxLandingWeight = true;
                    Assert.Equal(66000, session.LandingWeight.In<Kilogram>(), 3);

                    int told = 0;
                    session.IsCalculatingChanged += (s, e) => told++;
                    session.IsCalculating = true;
                    session.IsCalculating = true;
                    session.IsCalculating = false;
                    Assert.Equal(2, told);
                    session.Dispose();
                    session.IsCalculating = true;
                    Assert.Equal(2, told);
                }
                finally
                {
                    // the type is the account's, shared with the other tests
                    type.EmptyWetMass = empty;
                    type.MaxTakeOffMass = takeoff;
                    type.MaxLandingMass = landing;
                }
            }
        }

        // Web page: each of the flight's values goes into the page's address encoded, so a user name with an
        // ampersand or a plus stays one value.
        [Fact]
        public void TheWebPagesAddressCarriesEachValueWhole()
        {
            var page = new RunwayAnalysisWebViewModel();
            page.OpenRunwayAnalysis(new RunwayAnalysisWebViewModel.OpenRunWayAnalysisParameters { Account = "EDDF", Username = "ops&plan+1", Dep = "EDDF" });
            Assert.Contains("&ACCOUNT=EDDF&USERNAME=ops%26plan%2B1&", page.RunwayAnalysisUri.OriginalString);
        }

        // Licence: the account holds no provider's licence, so its manager has the aircraft registered nowhere, the
        // aircraft has no contamination options, and no report can be fetched.
        [Fact]
        public void AnUnlicensedAccountGetsNoAnalysisOfItsAircraft()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = Flight(installed);
                var session = new CRunwayAnalysisDataController(flight, RunwayAnalysisFlightPhase.Takeoff, "Departure");
                bool told = false;
                session.AircraftSupportedChanged += (s, e) => told = true;

                Assert.False(session.PreloadAircraftData());
                Assert.False(session.AircraftIsSupported);
                Assert.False(told);
                Assert.Null(session.TakeoffAircraftContaminationOptions);
                Assert.ThrowsAny<Exception>(() => session.FetchReport(installed.Installation.User, flight.FlightSpec.Gufi, RunwayAnalysisReportType.Departure));
            }
        }
    }
}
