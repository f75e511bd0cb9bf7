using System.Collections.Generic;
using System.Linq;
using Microsoft.SqlServer.Types;
using SelnoTix.Geography.Calculations;
using SelnoTix.Utility.GeoTools;
using Xunit;

namespace SelnoTix.Tests.GeoTools
{
    public class AreaIntersectorTests
    {
        // What the program's airspace lookup hands in: FIR polygons as well-known text "lon lat".
        private class Area : IArea, IAreaInfo
        {
            public Area(string code, string wkt) { Code = code; Name = code + " FIR"; Geo = SqlGeography.Parse(wkt); }
            public string Code { get; }
            public string Name { get; }
            public IAreaInfo Info => this;
            public SqlGeography Geo { get; }
        }

        private class Lookup : IAirspaceLookup
        {
            private readonly IList<IArea> areas;
            public Lookup(params IArea[] areas) { this.areas = areas; }
            public IList<IArea> GetAllAreas() => areas;
        }

        private class RoutePoint : IPoint
        {
            public RoutePoint(string id, double lat, double lon) { Identifier = id; Lat = lat; Lon = lon; }
            public string Identifier { get; }
            public double Lat { get; }
            public double Lon { get; }
            public double DistanceAccumulated => 0;
            public string Meta => "";
            public PointType Type => PointType.Routepoint;
            public IAreaInfo FromArea => null;
            public IAreaInfo ToArea => null;
        }

        private static readonly Area West = new Area("AAAA", "POLYGON((0 0, 10 0, 10 10, 0 10, 0 0))");
        private static readonly Area East = new Area("BBBB", "POLYGON((10 0, 20 0, 20 10, 10 10, 10 0))");

        private static readonly IList<IPoint> Route = new List<IPoint> { new RoutePoint("A", 5, -5), new RoutePoint("B", 5, 15) };

        private static double Nm(double lat1, double lon1, double lat2, double lon2) =>
            new AreaIntersector(new Lookup()).Distance(new RoutePoint("", lat1, lon1), new RoutePoint("", lat2, lon2));

        // The stand-in for SQL Server's geography cuts on the plane, so crossing points may lie a
        // little off the great circle: lengths are compared to a tenth of a mile.
        private static void Near(double expected, double actual) => Assert.InRange(actual, expected - 0.1, expected + 0.1);

        [Fact]
        public void GetIntersections_GivesTheDistanceFlownInEachArea()
        {
            var sections = new AreaIntersector(new Lookup(West, East)).GetIntersections(Route).Distances;

            Assert.Equal(new[] { "", "AAAA", "BBBB" }, sections.Select(s => s.Info.Code));
            Near(Nm(5, 0, 5, 10), sections[1].Distance);
            Near(Nm(5, 10, 5, 15), sections[2].GCD);
        }

        [Fact]
        public void GetCrossings_GivesEntryAndExitPointsBetweenTheRoutePoints()
        {
            var points = new AreaIntersector(new Lookup(West, East)).GetCrossings(Route);

            Assert.Equal(new[] { -5.0, 0, 10, 15 }, points.Select(p => p.Lon));
            Assert.Equal(new[] { PointType.Routepoint, PointType.Intersectionpoint, PointType.Intersectionpoint, PointType.Routepoint }, points.Select(p => p.Type).ToArray());
            Assert.Equal(new[] { "", "AAAA", "BBBB", "" }, points.Select(p => p.ToArea.Code));
            Near(Nm(5, -5, 5, 15), points.Last().DistanceAccumulated);
        }

        [Fact]
        public void Distance_IsTheGreatCircleInNauticalMiles()
        {
            // London Heathrow to New York JFK, 5539 km or 2991 NM on the mean-radius sphere.
            Assert.Equal(2991, Nm(51.4775, -0.4614, 40.6397, -73.7789), 0);
            // One degree of latitude is 60.04 NM.
            Assert.Equal(60.04, Nm(10, 20, 11, 20), 2);
        }

        [Fact]
        public void SimpleIntersector_SumsSeveralPassesAndEndsWithThePartOutsideEveryArea()
        {
            // A U-shaped area: the route goes in, out over the gap, and in again.
            var u = new Area("UUUU", "POLYGON((0 0, 10 0, 10 10, 6 10, 6 2, 4 2, 4 10, 0 10, 0 0))");

            var sections = new AreaIntersector(new Lookup(u)).SimpleIntersector(Route).Distances;

            Assert.Equal(new[] { "UUUU", "" }, sections.Select(s => s.Info.Code));
            Near(Nm(5, 0, 5, 4) + Nm(5, 6, 5, 10), sections[0].Distance);
            Near(Nm(5, -5, 5, 0) + Nm(5, 4, 5, 6) + Nm(5, 10, 5, 15), sections[1].Distance);
        }

        [Fact]
        public void Errors_CarryTheirCodeAndMessage()
        {
            var e = GeoToolsException.GeoToolsException_IntersectionError_LineError(3);

            Assert.Equal(1003, e.Code);
            Assert.Equal("Invalid number of points on line: 3 points", e.Message);
            Assert.Equal(1007, GeoToolsException.GeoToolsException_Segment_InvalidNumberOfPoints().Code);
        }
    }
}
