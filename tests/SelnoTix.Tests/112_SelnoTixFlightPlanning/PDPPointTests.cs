using System;
using System.Linq;
using SelnoTix.FlightPlanning.ViewModel.PDPPlanning;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.FlightPlanning.ViewModel.PDPPlanning.Converters;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.DomainASFlight;
using Xunit;

namespace SelnoTix.Tests.FlightPlanning
{
    /// <summary>
    /// The flight log's waypoints become PDP points on the navigation data valid at departure: a known
    /// waypoint is the data set's point nearest to the logged position, an unknown one a point of its own.
    /// </summary>
    [Collection(Installation.Collection)]
    public class PDPPointTests
    {
        [Fact]
        public void LoggedWaypointsBecomePointsOfTheValidDataSetOrOfTheirOwn()
        {
            using (var installed = new InstalledFlight())
            {
                var converter = new PDPPointConverter(installed.Flight());

                var known = converter.ConvertToPDPPoint(new MainlogWaypoint { Index = 3, WaypointId = "TABUM", Latitude = "49.5", Longitude = "10.2", FlightLevel = "350", Variation = "2" });
                var unknown = converter.ConvertToPDPPoint(new MainlogWaypoint { Index = 4, WaypointId = "XUNKN", Latitude = "49.0", Longitude = "11.0", FlightLevel = "F35", Variation = "2" });

                Assert.Equal(11, known.Point.PointId);
                Assert.Equal(350, known.Flightlevel);
                Assert.Equal(3, known.RoutePointIndex);
                Assert.Equal(-1, unknown.Point.PointId);
                Assert.Equal("XUNKN", unknown.Point.Identifier);
                Assert.Equal(0, unknown.Flightlevel);
            }
        }

        // The PDP calculation's initial route is the calculated route's en-route waypoints, each with the ATC
        // route flown up to it and its distance along the route; the whole route ends at the destination.
        [Fact]
        public void TheInitialRouteHoldsTheATCRouteAndDistanceToEachWaypoint()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = CalculatedFlight.Flight(installed);
                var route = SelnoTix.Domain.ASFlight.ExtensionMethods.FlightRouteExtensionMethods.CreateCustomFlightRoute(flight, "FFM UL975 TABUM", null, null, null, "Custom 1", null, "", "Custom");
                flight.FlightRoute = route;
                CalculatedFlight.Calculate(flight, route);

                var initial = new PDPRouteFactory(flight, null).CreatePDPInitialRoute(route);

                var waypoints = initial.GetWaypoints();
                Assert.Equal(new[] { "FFM", "ANEKI", "TABUM" }, waypoints.Select(w => w.Waypoint.WaypointId).Take(3));
                Assert.Equal("FFM UL975 TABUM", waypoints.Single(w => w.Waypoint.WaypointId == "TABUM").ATCRoute);
                Assert.True(waypoints.Zip(waypoints.Skip(1), (a, b) => a.DistanceToWaypoint < b.DistanceToWaypoint).All(x => x));
                Assert.InRange(initial.CalculateRoutedistance(), waypoints.Last().DistanceToWaypoint + 1, 250);
            }
        }
    }
}
