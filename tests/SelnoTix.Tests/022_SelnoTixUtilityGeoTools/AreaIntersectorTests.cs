/*
 * Builds small NAV2 databases of FIR polygons and checks the area intersector against them. Lookup
 * creates a fresh database, inserts each polygon and wraps it in an airspace lookup. West and East
 * share the meridian at longitude 10 and are built once and shared by the tests. Expected lengths
 * come from the intersector's own Distance, so the section and crossing tests depend on the
 * distance test being right.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using Microsoft.SqlServer.Types;
using SelnoTix.BusinessLogic.OverflightCost;
using SelnoTix.BusinessLogic.OverflightCost.Model;
using SelnoTix.Tests.SqlServerStandIn;
using SelnoTix.Geography.Calculations;
using SelnoTix.Utility.GeoTools;
using Xunit;

namespace SelnoTix.Tests.GeoTools
{
    public class AreaIntersectorTests
    {
        // The program's airspace lookup (131) over FIR polygons in a NAV2 database of the SQL Server stand-in,
        // and its route points.
        private static IAirspaceLookup Lookup(params (string code, string wkt)[] firs)
        {
            // Each call creates its own database, so the U-shaped lookup cannot see West or East.
            string db = SqlServer.NewDatabase("NAV2", "009_SelnoTixNavigationDatabase/database/NAV2.sql");
            SqlServer.Execute(db, "INSERT INTO SystemParameters (Id, positionfactor) VALUES (1, 100)");
            // Ids run from 1 in argument order, one per FIR.
            int id = 0;
            foreach (var fir in firs)
            {
                var shape = new SqlParameter { SqlDbType = SqlDbType.Udt, UdtTypeName = "geography", Value = SqlGeography.Parse(fir.wkt) };
                // The same shape fills all three geography columns, so whichever one the lookup
                // reads, it sees the same polygon; the code serves as both ICAO code and address.
                SqlServer.Execute(db, "INSERT INTO Airspace (Id, ICAOCode, Name, AirspaceAddress, AirspaceType, SQLGeography, SmallerSQLGeography, BufferedSQLGeography) " +
                    "VALUES (@Id, @Code, @Name, @Code, 0, @Shape, @Shape, @Shape)", "@Id", ++id, "@Code", fir.code, "@Name", fir.code + " FIR", "@Shape", shape);
            }
            return new AirspaceLookup(SqlServer.ConnectionString(db));
        }

        private static IPoint RoutePoint(string id, double lat, double lon) => new Point { Identifier = id, Lat = lat, Lon = lon, Meta = "", Type = PointType.Routepoint };

        /// <summary>
        /// WKT puts longitude first, so West spans longitudes 0 to 10 and latitudes 0 to 10.
        /// </summary>
        private static readonly (string, string) West = ("AAAA", "POLYGON((0 0, 10 0, 10 10, 0 10, 0 0))");
        private static readonly (string, string) East = ("BBBB", "POLYGON((10 0, 20 0, 20 10, 10 10, 10 0))");
        private static readonly Lazy<IAirspaceLookup> WestAndEast = new Lazy<IAirspaceLookup>(() => Lookup(West, East));

        /// <summary>
        /// Along latitude 5 from longitude -5 to 15, the route starts outside both areas, crosses
        /// into West at 0 and into East at 10, and ends inside East.
        /// </summary>
        private static readonly IList<IPoint> Route = new List<IPoint> { RoutePoint("A", 5, -5), RoutePoint("B", 5, 15) };

        private static double Nm(double lat1, double lon1, double lat2, double lon2) =>
            new AreaIntersector(WestAndEast.Value).Distance(RoutePoint("", lat1, lon1), RoutePoint("", lat2, lon2));

        // The stand-in for SQL Server's geography cuts on the plane, so crossing points may lie a
        // little off the great circle: lengths are compared to a tenth of a mile.
        private static void Near(double expected, double actual) => Assert.InRange(actual, expected - 0.1, expected + 0.1);

        [Fact]
        public void GetIntersections_GivesTheDistanceFlownInEachArea()
        {
            var sections = new AreaIntersector(WestAndEast.Value).GetIntersections(Route).Distances;

            // The outside part comes first, then the areas in the order the route enters them.
            Assert.Equal(new[] { "", "AAAA", "BBBB" }, sections.Select(s => s.Info.Code));
            Near(Nm(5, 0, 5, 10), sections[1].Distance);
            // East's part runs from 10 to 15 because B lies inside East.
            Near(Nm(5, 10, 5, 15), sections[2].GCD);
        }

        [Fact]
        public void GetCrossings_GivesEntryAndExitPointsBetweenTheRoutePoints()
        {
            var points = new AreaIntersector(WestAndEast.Value).GetCrossings(Route);

            // Only the two edge crossings come between the route points; there is none at 15.
            Assert.Equal(new[] { -5.0, 0, 10, 15 }, points.Select(p => p.Lon));
            Assert.Equal(new[] { PointType.Routepoint, PointType.Intersectionpoint, PointType.Intersectionpoint, PointType.Routepoint }, points.Select(p => p.Type).ToArray());
            // Each point names the area the route enters there, and the last route point gets the
            // outside code.
            Assert.Equal(new[] { "", "AAAA", "BBBB", "" }, points.Select(p => p.ToArea.Code));
            // At the last point, the accumulated distance is the length of the whole route.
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
            var u = Lookup(("UUUU", "POLYGON((0 0, 10 0, 10 10, 6 10, 6 2, 4 2, 4 10, 0 10, 0 0))"));

            var sections = new AreaIntersector(u).SimpleIntersector(Route).Distances;

            // Both passes through the U fall into one entry, and the outside entry holds three
            // pieces.
            Assert.Equal(new[] { "UUUU", "" }, sections.Select(s => s.Info.Code));
            Near(Nm(5, 0, 5, 4) + Nm(5, 6, 5, 10), sections[0].Distance);
            Near(Nm(5, -5, 5, 0) + Nm(5, 4, 5, 6) + Nm(5, 10, 5, 15), sections[1].Distance);
        }

        [Fact]
        public void SimpleIntersector_GivesAWholeRouteOutsideEveryAreaToTheOutsideEntry()
        {
            // At latitude 30 the route lies north of both areas.
            var route = new List<IPoint> { RoutePoint("C", 30, 40), RoutePoint("D", 30, 45) };

            var sections = new AreaIntersector(WestAndEast.Value).SimpleIntersector(route).Distances;

            Assert.Equal(new[] { "" }, sections.Select(s => s.Info.Code));
            Near(Nm(30, 40, 30, 45), sections[0].Distance);
            // The route is a single leg, so its distance and its great circle are equal.
            Near(Nm(30, 40, 30, 45), sections[0].GCD);
        }
    }
}
