using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.BorderIntersection;
using SelnoTix.Domain.BorderIntersection.Entity;
using SelnoTix.Domain.BorderIntersection.Managers;
using SelnoTix.Domain.Users;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.WebServiceFactory;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Tests.DomainASFlight;
using SelnoTix.Tests.DomainASLocation;
using Unity;
using Xunit;
using WS = SelnoTix.Foundation.ASWebServices.BorderIntersectionServiceReference;

namespace SelnoTix.Tests.DomainBorderIntersection
{
    /// <summary>
    /// The border intersection manager and the request it sends to the border service of stubs/ASWebServicesStandIn;
    /// the manager translates the answer along the nav events of the calculated flight log.
    /// </summary>
    [Collection(Installation.Collection)]
    public class BorderIntersectionServiceTests
    {
        public BorderIntersectionServiceTests()
        {
            WebServiceFactoryFacade.RegisterBorderIntersectionService(StandIn.Url("BorderIntersectionService"));
        }

        private static readonly User Dispatcher = new User { PPSName = "SNX", PPSUserName = "dispatch1" };

        // The FIRs Langen (west of 10E) and Munich, as a caller may name them.
        private static BorderIntersectionParameters Firs() => new BorderIntersectionParameters
        {
            CalculateCountryBorderIntersections = true,
            FirsToCalculateIntersections = new List<Airspace>
            {
                new FIR { Name = "EDGG", Shape = "POLYGON((6 48, 10 48, 10 52, 6 52, 6 48))", UpperFLLimit = 660 },
                new FIR { Name = "EDMM", Shape = "POLYGON((10 47, 13 47, 13 52, 10 52, 10 47))", UpperFLLimit = 660 }
            }
        };

        // The request of the flight EDDF FFM UL975 MIQ EDDM is answered with its airports (in their FIRs), waypoints
        // and the border of the FIRs asked for between them, in distance order.
        [Fact]
        public void RequestOfAFlightIsAnsweredWithItsBordersInRouteOrder()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = installed.Flight();
                flight.AircraftState = installed.Aircraft().CreateStateObject();
                flight.FlightRoute = flight.DestinationFlightRouteController.CreateFlightRoute(flight.FlightRules, "DCT FFM UL975 MIQ DCT",
                    SelnoTix.Domain.ASRoute.ExtentionMethods.SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification());

                var request = RequestFactory.CreateBorderIntersectionRequest(Dispatcher, flight, Firs());
                WS.BorderIntersectionResponse response;
                using (var service = WebServiceFactoryContainer.WebServiceFactories.Resolve<IBorderIntersectionServiceFactory>().GetBorderIntersectionService())
                    response = service.CalculateBorderIntersection(request);

                Assert.True(response.Success);
                Assert.Equal(new[] { "EDGG", "FFM", "EDGG-EDMM", "MIQ", "EDMM" }, response.IntersectionPoints.Select(p =>
                    p is WS.InputPoint input ? input.Id : p is WS.BorderIntersectionPoint border ? border.Exit.Name + "-" + border.Entry.Name : ((WS.StartEndPoint)p).FIR));
                Assert.Equal(response.IntersectionPoints.Select(p => p.DistanceFromStart).OrderBy(d => d), response.IntersectionPoints.Select(p => p.DistanceFromStart));
                Assert.Equal("UL975", response.IntersectionPoints.OfType<WS.InputPoint>().First().SegmentToNextPoint);
            }
        }

        // The calculation to its end: the calculated flight EDDF MIQ EDDM (PPS calculation stand-in) gets its items in route order, from
        // EDDF to EDDM, each with the time and level of the flight log's nav events at its distance; the border (10E) lies
        // before the first route point and takes its time from the departure in proportion to distance.
        [Fact]
        public void TheBordersOfACalculatedFlightGetTheTimesOfItsLog()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = CalculatedFlight.Flight(installed);
                var route = SelnoTix.Domain.ASFlight.ExtensionMethods.FlightRouteExtensionMethods.CreateCustomFlightRoute(flight, "MIQ", null, null, null, "Custom 1", null, "", "Custom");
                flight.FlightRoute = route;
                var log = CalculatedFlight.Calculate(flight, route);

                var items = BorderIntersectionManager.CalculateBorderIntersections(Dispatcher, flight, log, Firs(), e => throw e).Items;
                Assert.StartsWith("EDDF", items.First().WayPoint);
                Assert.StartsWith("EDDM", items.Last().WayPoint);
                var (border, miq) = (items.Single(i => i.BorderIntersectionItemType == BorderIntersectionItemType.FirIntersection), items[2]);
                Assert.Equal("MIQ", miq.WayPoint);
                Assert.Equal(miq.EET.TotalSeconds * border.DistanceFromStart / miq.DistanceFromStart, border.EET.TotalSeconds, 0);
                Assert.Equal(flight.DepartureTime + border.EET, border.ETA);
                Assert.Equal(items.Select(i => i.EET).OrderBy(t => t), items.Select(i => i.EET));
                Assert.Equal(flight.DepartureTime + items.Last().EET, items.Last().ETA);
            }
        }

        // The calculation for a flight without a log: the service's answer gives no items.
        [Fact]
        public void AFlightWithoutLogGetsNoItems()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = installed.Flight();
                flight.AircraftState = installed.Aircraft().CreateStateObject();
                flight.FlightRoute = flight.DestinationFlightRouteController.CreateFlightRoute(flight.FlightRules, "DCT FFM UL975 MIQ DCT",
                    SelnoTix.Domain.ASRoute.ExtentionMethods.SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification());

                Assert.Empty(BorderIntersectionManager.CalculateBorderIntersections(Dispatcher, flight, null, Firs(), e => throw e).Items);
            }
        }

        // The calculation's error path: a flight the service can't place is refused with its fault, which the callback gets.
        [Fact]
        public void ServiceFaultGoesToTheCallback()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = installed.Flight();
                flight.AircraftState = installed.Aircraft().CreateStateObject();
                flight.DestinationAirport = installed.Airport("EKCH");
                Exception failure = null;
                Assert.Null(BorderIntersectionManager.CalculateBorderIntersections(Dispatcher, flight, null, Firs(), e => failure = e));
                Assert.Contains("EKCH", failure.Message);
            }
        }

        // No licence is granted here (offline, and refused online), so no account is licensed; nor is a missing one.
        [Fact]
        public void AnAccountWithoutLicenceIsNotLicensed()
        {
            Assert.False(BorderIntersectionManager.IsLicensed(new EAccount { Name = "Nordic Air" }));
            Assert.False(BorderIntersectionManager.IsLicensed((global::ASInterfaces.UserInterfaces.IUser)null));
            Assert.False(BorderIntersectionManager.IsLicensed((global::ASInterfaces.UserInterfaces.IAccount)null));
        }
    }
}
