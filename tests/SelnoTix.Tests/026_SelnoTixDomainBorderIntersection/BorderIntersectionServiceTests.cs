using System;
using System.Linq;
using System.ServiceModel;
using SelnoTix.Domain.BorderIntersection.Entity;
using SelnoTix.Domain.BorderIntersection.Managers;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.WebServiceFactory;
using SelnoTix.Tests.ASWebServices;
using Unity;
using Xunit;
using WS = SelnoTix.Foundation.ASWebServices.BorderIntersectionServiceReference;

namespace SelnoTix.Tests.DomainBorderIntersection
{
    /// <summary>
    /// J2 from the request that RequestFactory builds to the service call the manager makes (the
    /// manager and RequestFactory take 036's flight, which is not built yet).
    /// </summary>
    [Collection("WebServiceFactories")]
    public class BorderIntersectionServiceTests
    {
        public BorderIntersectionServiceTests()
        {
            WebServiceFactoryFacade.RegisterBorderIntersectionService(StandIn.Url("BorderIntersectionService"));
        }

        private static BorderIntersectionRequest Request(string route, string destination) => new BorderIntersectionRequest
        {
            PPSName = "SNX",
            PPSUserName = "dispatch1",
            CalculateCountryBorderIntersections = true,
            CalculateAllFIRIntersections = true,
            FirsToCalculateIntersections = new IAirspace[0],
            FlightSpecification = new FlightSpecification
            {
                DepartureAirport = "EDDM",
                DestinationAirport = destination,
                ATCRoute = route,
                ScheduledTimeOfDeparture = new DateTime(2026, 5, 1, 8, 0, 0),
                CalculationOptions = new FlightCalculationOptions { SIDSTAROptions = new FlightCalculationSIDSTAROptions { UseLongestSIDSTAR = true } }
            }
        };

        private static WS.BorderIntersectionResponse Calculate(BorderIntersectionRequest request)
        {
            using (var service = WebServiceFactoryContainer.WebServiceFactories.Resolve<IBorderIntersectionServiceFactory>().GetBorderIntersectionService())
                return service.CalculateBorderIntersection(request);
        }

        // J2: Munich - Salzburg - Vienna - Bratislava crosses DE/AT and AT/SK and the FIRs between them, in route order.
        [Fact]
        public void RouteCrossesCountriesAndFirsInOrder()
        {
            var response = Calculate(Request("DCT SBG UL856 NATEX DCT", "LZIB"));

            Assert.True(response.Success);
            var crossings = response.IntersectionPoints.OfType<WS.BorderIntersectionPoint>().ToList();
            var countries = crossings.Where(c => c.IntersectionNodeType == WS.IntersectionNodeType.CountryIntersection)
                                     .Select(c => ((WS.NationalAirspace)c.Exit).CountryCode + "-" + ((WS.NationalAirspace)c.Entry).CountryCode);
            Assert.Equal(new[] { "DE-AT", "AT-SK" }, countries);
            Assert.Equal(new[] { "EDMM-LOVV", "LOVV-LZBB" }, crossings.Where(c => c.IntersectionNodeType == WS.IntersectionNodeType.FirIntersection)
                                                                        .Select(c => ((WS.FIR)c.Exit).ICAOCode + "-" + ((WS.FIR)c.Entry).ICAOCode));
            Assert.Equal(response.IntersectionPoints.Select(p => p.DistanceFromStart).OrderBy(d => d), response.IntersectionPoints.Select(p => p.DistanceFromStart));
            var sbg = response.IntersectionPoints.OfType<WS.InputPoint>().First();
            Assert.Equal("SBG", sbg.Id);
            Assert.Equal("UL856", sbg.SegmentToNextPoint);
            Assert.Equal(1.0, response.IntersectionPoints.Last().Fraction, 6);
        }

        // J2's error path: the service's InvalidRequestFault is what the manager hands to its callback.
        [Fact]
        public void UnknownAirportIsAnInvalidRequestFault()
        {
            var fault = Assert.Throws<FaultException<WS.InvalidRequestFault>>(() => Calculate(Request("DCT", "XXXX")));
            Assert.Contains("XXXX", fault.Detail.ErrorMessage);
        }
    }
}
