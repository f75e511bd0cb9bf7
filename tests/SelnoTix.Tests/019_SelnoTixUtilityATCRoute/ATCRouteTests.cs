/*
 * Tests the ATCRoute parts that can run without a navigation look-up: the input checks in
 * ATCRouteResolver, the Graph that chooses among candidate points, moving a point along a bearing,
 * both forms of ATCRouteComposer.ComposeATC, and the ATCUtils level and speed conversions. Graph
 * is built with an edge-cost function and a node-cost function. Steps are added in route order,
 * each as a single node, a set of alternative nodes, or a set of alternative chains. ShortestPath
 * returns the chosen node for each step, with a chosen chain written out point by point.
 */
using System.Collections.Generic;
using SelnoTix.Utility;
using SelnoTix.Utility.ATCRoute;
using Xunit;

namespace SelnoTix.Tests.ATCRoute
{
    // The resolver's own look-up (130's NavLookupServiceLegacy over 129's NavLookupService) is not
    // built yet, so ResolveATCRoute is taken up to the first look-up call.
    public class ATCRouteTests
    {
        [Theory]
        [InlineData("", "EGLL", "DVR UL9 KONAN", 8001)]
        [InlineData("EDDF", " ", "DVR UL9 KONAN", 8002)]
        [InlineData("EDDF", "EGLL", "\r\n", 8003)]
        public void ResolveATCRoute_RejectsMissingInputsWithTheirCodes(string dep, string dest, string route, int code)
        {
            // A null look-up service is enough here because each case is refused with its own
            // code: an empty departure gives 8001, a whitespace destination gives 8002, and a
            // route made only of line breaks gives 8003.
            var resolver = new ATCRouteResolver(null);
            var ex = Assert.Throws<ATCRouteException>(() => resolver.ResolveATCRoute(dep, dest, route));
            Assert.Equal(code, ex.Code);
        }

        [Fact]
        public void Graph_ShortestPath_PicksTheCandidateWithTheLowestEdgeAndNodeCost()
        {
            var positions = new Dictionary<string, double> { { "A", 0 }, { "B1", 1 }, { "B2", 9 }, { "C", 2 } };
            // The edge cost is the gap between the two positions. The node cost is 100 for B1 and
            // 0 for every other node.
            var graph = new Graph<string>((s, d) => System.Math.Abs(positions[d] - positions[s]), n => n == "B1" ? 100 : 0);
            graph.AddNextStep("A");
            graph.AddNextStep(new[] { "B1", "B2" });
            graph.AddNextStep("C");
            // B1 is nearer (2 against 16) but its node cost of 100 makes B2 the cheaper candidate.
            Assert.Equal(new[] { "A", "B2", "C" }, graph.ShortestPath());

            // An airway replaces the entry step by chains of points, one per matching airway.
            graph.RemoveLastStep();
            // The chain B1,C follows the chosen B candidate, and B2 is still the one chosen.
            graph.AddNextStep(new List<List<string>> { new List<string> { "B1", "C" } });
            Assert.Equal(new[] { "A", "B2", "B1", "C" }, graph.ShortestPath());
        }

        [Fact]
        public void Graph_ShortestPath_RunsFromTheFirstNodeOverEveryChainLeftByARemovedStep()
        {
            var positions = new Dictionary<string, double> { { "A1", 0 }, { "A2", 50 }, { "B1", 1 }, { "C1", 2 }, { "B2", 9 }, { "C2", 10 }, { "D", 3 }, { "E", 3 } };
            var graph = new Graph<string>((s, d) => System.Math.Abs(positions[d] - positions[s]), n => 0);
            // Two candidates for the first point: A2 can't be reached from A1.
            graph.AddNextStep(new[] { "A1", "A2" });
            graph.AddNextStep(new List<List<string>> { new List<string> { "B1", "C1" }, new List<string> { "B2", "C2" } });
            graph.AddNextStep("D");
            // Removing D leaves both chains in place, and E is then joined to the end of each one.
            // A1,B1,C1,E costs 1+1+1=3, while A1,B2,C2,E costs 9+1+7=17.
            graph.RemoveLastStep();
            graph.AddNextStep("E");
            Assert.Equal(new[] { "A1", "B1", "C1", "E" }, graph.ShortestPath());
        }

        [Fact]
        public void Extendpoint_MovesThePointAlongTheBearingInNauticalMiles()
        {
            var point = new ATCRoutePoint { Lat = 0, Lon = 0 };
            // A bearing of 90 degrees is due east, so Lat stays 0 and only Lon grows.
            new ATCRouteResolver(null).Extendpoint(point, 90, 60);
            Assert.Equal(0, point.Lat, 6);
            // 60 NM on the 3440.065 NM sphere is 0.99932 degrees of arc.
            Assert.Equal(0.99932, point.Lon, 4);
        }

        /// <summary>
        /// Builds a point with only its identifier, connection to the next point, speed and level
        /// set.
        /// </summary>
        private static ATCRoutePoint P(string id, string connection, string speed, string fl)
            => new ATCRoutePoint { Identifier = id, Connection = connection, Speed = speed, FL = fl };

        [Fact]
        public void ComposeATC_WritesAirwaysOnceAndOnlyChangedSpeedLevelBlocks()
        {
            // Each Connection is the way to the next point. The airports at both ends are left out
            // of the text. Only the opening speed/level block is written, and XYZ drops out
            // because it lies inside UL9 between DEF and GHI. JKL carries /N0450F370 because its
            // level differs from GHI's. An empty list gives an empty string.
            var points = new List<ATCRoutePoint>
            {
                P("EDDF", "DCT", "N0450", "F350"),
                P("ABC", "DCT", "N0450", "F350"),
                P("DEF", "UL9", "N0450", "F350"),
                P("XYZ", "UL9", "N0450", "F350"),
                P("GHI", "DCT", "N0450", "F350"),
                P("JKL", "DCT", "N0450", "F370"),
                P("EGLL", "", "", ""),
            };
            Assert.Equal("N0450F350 ABC DCT DEF UL9 GHI DCT JKL/N0450F370 DCT", new ATCRouteComposer().ComposeATC(points));
            Assert.Equal(string.Empty, new ATCRouteComposer().ComposeATC(new List<ATCRoutePoint>()));
        }

        /// <summary>
        /// Fills the composer-point interface, with the flight rule left empty by default.
        /// </summary>
        private static IATCComposerRoutePoint C(string id, string connection, string speed, string altitude, string rule = "")
            => new ATCComposerRoutePoint { Identifier = id, ConnectionToNext = connection, Speed = speed, Altitude = altitude, FlightRule = rule };

        [Fact]
        public void ComposeATC_CompressesAirwayPointsAndReportsLevelChanges()
        {
            var points = new List<IATCComposerRoutePoint>
            {
                C("EDDF", "DCT", "N0250", "F100"),
                C("ABC", "UL9", "N0450", "F350"),
                C("DEF", "UL9", "N0450", "F350"),
                C("GHI", "DCT", "N0450", "F350"),
                C("JKL", "DCT", "N0450", "F390"),
                C("MNO", "DCT", "N0450", "F390"),
                C("EGLL", "", "N0300", "F050"),
            };
            // EDDF's N0250F100 and EGLL's N0300F050 don't appear in the text, so the opening block
            // is taken from ABC.
            var atc = new ATCRouteComposer().ComposeATC(points, true, true);
            // DEF is dropped inside UL9; the climb to F390 is written where it starts, at GHI; the
            // skipped departure and destination keep only the connections from and to them.
            Assert.Equal("N0450F350 DCT ABC UL9 GHI/N0450F390 DCT JKL DCT MNO DCT", atc);
        }

        [Theory]
        [InlineData("F350", 350)]
        [InlineData("M0350", 115)]
        [InlineData("F35", 0)]
        public void AltitudeToFL_ReadsFeetAndMetricLevels(string altitude, short expected)
        {
            // M0350 is 3500 m, which is 11483 ft, so FL114.8, reported as 115; that result means
            // the value is rounded rather than truncated. F35, with too few digits, gives 0.
            Assert.Equal(expected, ATCUtils.AltitudeToFL(altitude));
        }

        [Theory]
        [InlineData("N0450", "F350", 450)]
        [InlineData("K1852", "F350", 1000)]
        // Mach 0.82 at FL350 (ISA -54.3 C): 0.82 * 576.4 kt.
        [InlineData("M082", "F350", 473)]
        [InlineData("X1234", "F350", 0)]
        public void SpeedToKnots_ConvertsKnotsKilometresAndMach(string speed, string altitude, short expected)
        {
            // K1852 is 1852 km/h, which is 1852 / 1.852 = 1000 kt. The Mach case, 0.82 * 576.4 =
            // 472.6, is reported as 473. An unknown prefix such as X gives 0.
            Assert.Equal(expected, ATCUtils.SpeedToKnots(speed, altitude));
        }
    }
}
