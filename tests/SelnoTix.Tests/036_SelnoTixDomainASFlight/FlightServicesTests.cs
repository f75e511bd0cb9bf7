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
        public void J19_TheRunwaysOfTheFlightsAirportsComeFromTheRunwayService()
        {
            using (var installed = new InstalledFlight())
            {
                WebServiceFactoryFacade.RegisterRunwaySelectionService(StandIn.Url("RunwaySelectionService"));
                var flight = installed.Flight();
                flight.AircraftState = new SelnoTix.Domain.Aircraft.Entity.EFBOAircraft { Name = "FBO450", TailNumber = "OY-FBO", TrueAirSpeed = 450 }.CreateStateObject();
                var runways = new SelnoTix.Domain.ASFlight.Mediator.MRunwaySelectionManager(installed.Installation.User).GetAllRunways(flight).ToList();
                var departure = runways.Single(r => r.Airport.Identifier == "EDDF");
                // the service's 25C and 07L; NAV2 of the test knows RW25C only
                Assert.Equal(new[] { "RW25C" }, departure.Runways.Select(r => r.Identifier));
                Assert.Equal(new[] { "TOBAK1F" }, departure.NoUseSids.SelectMany(s => s.Value));
            }
        }
    }
}
