using System;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.FlightPlanning.ViewModel.PDPPlanning.Converters;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.DomainASFlight;
using Xunit;

namespace SelnoTix.Tests.FlightPlanning
{
    /// <summary>
    /// J17: the flight log's waypoints become PDP points on the navigation data valid at departure: a known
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
    }
}
