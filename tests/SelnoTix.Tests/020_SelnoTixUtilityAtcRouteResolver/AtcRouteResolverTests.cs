/*
 * Tests the AtcRouteResolver element handlers that work without a navigation look-up, on a
 * Graph<RoutePoint> costed by great-circle distance with zero node cost. Elements turns route
 * tokens into a doubly linked list of AtcElement, with the speed/level suffix stripped into Ident
 * and the raw token kept as Source. Tests set element Types by hand wherever a handler looks at
 * its neighbours. Each handler takes an element and the graph and returns a status and an offset
 * to the next element; some add points to the graph, some retag the element, and some mark the
 * last graph point. FinalRouteHandler and AtcProfileChecker then turn resolved points into the
 * filed route with speed, level and distances.
 */
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Utility.AtcRouteResolver;
using SelnoTix.Utility.AtcRouteResolver.Contract;
using SelnoTix.Utility.AtcRouteResolver.Graph;
using SelnoTix.Utility.AtcRouteResolver.Models;
using Xunit;

namespace SelnoTix.Tests.AtcRouteResolver
{
    // RouteResolver over 129's NavLookupService runs in RouteResolverNavLookupTests; the handlers
    // that need no look-up are run here as RouteResolver joins them, on a graph of the resolver's
    // own kind.
    public class AtcRouteResolverTests
    {
        /// <summary>
        /// Links each element to its neighbours through Previous and Next. Type starts as Empty, so
        /// a handler sees unresolved neighbours unless a test sets them. For example, the token
        /// ABC/N0450F350 gets Ident ABC.
        /// </summary>
        private static List<AtcElement> Elements(params string[] tokens)
        {
            var speedAlt = new AtcElementHandlerSpeedAltitude();
            var list = new List<AtcElement>();
            AtcElement previous = null;
            foreach (var token in tokens)
            {
                var current = new AtcElement { Ident = speedAlt.RemoveSpeedAltitude(token), Source = token, Type = AtcElementType.Empty, Previous = previous };
                if (previous != null) previous.Next = current;
                list.Add(current);
                previous = current;
            }
            return list;
        }

        /// <summary>
        /// The edge cost is the great-circle distance between two points and every node costs 0, so
        /// distance alone decides among candidates.
        /// </summary>
        private static Graph<RoutePoint> NewGraph() => new Graph<RoutePoint>(AtcElementHandlerUtils.GetGCDistance, p => 0);

        private static RoutePoint At(string id, double lat, double lon) => new RoutePoint { Identifier = id, Latitude = lat, Longitude = lon };

        [Fact]
        public void Graph_SettlesDuplicateIdentsByGreatCircleDistance()
        {
            // Of the two B candidates, the one at 50N lies about one degree of longitude from A
            // and C, and the one at 10N lies 40 degrees of latitude away, so the one at 50N is
            // chosen.
            var graph = NewGraph();
            graph.AddNextStep(At("A", 50, 0));
            graph.AddNextStep(new[] { At("B", 10, 1), At("B", 50, 1) });
            graph.AddNextStep(At("C", 50, 2));
            Assert.Equal(50, graph.ShortestPath()[1].Latitude);
        }

        [Fact]
        public void Graph_RunsFromTheFirstNodeOverEveryChainLeftByARemovedStep()
        {
            var graph = NewGraph();
            // Two candidates for the first point: the one at 10N can't be reached from the one at 50N.
            graph.AddNextStep(new[] { At("A", 50, 0), At("A", 10, 0) });
            graph.AddNextStep(new List<List<RoutePoint>> { new List<RoutePoint> { At("B", 50, 1), At("C", 50, 2) }, new List<RoutePoint> { At("B", 40, 1), At("C", 40, 2) } });
            graph.AddNextStep(At("D", 50, 3));
            graph.RemoveLastStep();
            graph.AddNextStep(At("E", 50, 3));
            // After D is removed and E added, the chain at 50N is shorter than the chain at 40N,
            // and the path starts from the A at 50N, so every chosen point lies at 50N.
            Assert.Equal(new[] { 50.0, 50, 50, 50 }, graph.ShortestPath().Select(p => p.Latitude));
        }

        [Fact]
        public void PointHandler_ResolvesCoordinatesWithoutTheLookupAndRejectsBadLengths()
        {
            var graph = NewGraph();
            // Both services are null; coordinate tokens are read without them. 5230N01345W is
            // 52°30'N 13°45'W, giving 52.5 and -13.75, and 4530S12000E gives -45.5 and 120. An
            // offset of 1 means carry on with the next element.
            var handler = new AtcElementHandlerPoint(null, null);
            var elements = Elements("5230N01345W", "4530S12000E", "453N01230E");

            var result = handler.Handle(elements[0], graph);
            Assert.Equal(HandlingStatus.FullySuccessful, result.Status);
            Assert.Equal(1, result.OffsetToNextElement);
            handler.Handle(elements[1], graph);
            var points = graph.Nodes.Select(n => n.Value).ToList();
            Assert.Equal(new[] { 52.5, -13.75 }, new[] { points[0].Latitude, points[0].Longitude });
            Assert.Equal(new[] { -45.5, 120.0 }, new[] { points[1].Latitude, points[1].Longitude });
            Assert.Equal(PointSource.Absolute, points[1].Source);

            // 453N01230E has only three latitude digits, so it fails.
            Assert.Equal(HandlingStatus.Failed, handler.Handle(elements[2], graph).Status);
        }

        [Fact]
        public void DctHandler_AcceptsDctBetweenPointsOnly()
        {
            var elements = Elements("ABC", "DCT", "DEF", "UL9", "DCT/N0450F350", "GHI");
            elements[0].Type = AtcElementType.Point;
            elements[3].Type = AtcElementType.Airway;
            var handler = new AtcElementHandlerDct(null);

            // A DCT directly after a point succeeds and is retagged with Type DCT.
            var ok = handler.Handle(elements[1], NewGraph());
            Assert.Equal(HandlingStatus.FullySuccessful, ok.Status);
            Assert.Equal(AtcElementType.DCT, elements[1].Type);
            // after an airway, and with a speed/level change
            Assert.Equal(HandlingStatus.Failed, handler.Handle(elements[4], NewGraph()).Status);
            // With the neighbour turned into a point, the speed/level group on the DCT is the only
            // thing left against it, and the DCT still fails.
            elements[3].Type = AtcElementType.Point;
            Assert.Equal(HandlingStatus.Failed, handler.Handle(elements[4], NewGraph()).Status);
            // A token that isn't DCT is reported Unprocessed, not Failed.
            Assert.Equal(HandlingStatus.Unprocessed, handler.Handle(elements[0], NewGraph()).Status);
        }

        [Fact]
        public void NatTrackHandler_TakesTheTrackBetweenPoints()
        {
            var elements = Elements("NATA", "5020N03000W", "NATB", "5120N04000W");
            var handler = new AtcElementHandlerNatTrack(null);
            // NATA is the first element and has no point before it, so it fails.
            Assert.Equal(HandlingStatus.Failed, handler.Handle(elements[0], NewGraph()).Status);

            elements[1].Type = AtcElementType.Point;
            // NATB follows a coordinate point. It succeeds, is tagged Track, and its connector
            // ident is NATB itself.
            var result = handler.Handle(elements[2], NewGraph());
            Assert.Equal(HandlingStatus.FullySuccessful, result.Status);
            Assert.Equal(AtcElementType.Track, elements[2].Type);
            Assert.Equal("NATB", AtcElementHandlerUtils.GetConnectorIdent(elements[2]));
        }

        [Theory]
        [InlineData("ABC/N0450F350", "N0450", "F350", "ABC")]
        [InlineData("ABC/M082F370", "M082", "F370", "ABC")]
        [InlineData("ABC/K0830S1130", "K0830", "S1130", "ABC")]
        [InlineData("N0120VFR", "N0120", "VFR", "")]
        [InlineData("VFR", "", "VFR", "VFR")]
        [InlineData("ABC/N045F350", "", "", "ABC/N045F350")]
        [InlineData("4600N01500E/N0450F350", "N0450", "F350", "4600N01500E")]
        [InlineData("M0350", "", "M0350", "")]
        public void SpeedAltitudeHandler_SplitsSpeedLevelGroups(string token, string speed, string altitude, string stripped)
        {
            // A speed group is N or K with four digits, or M with three. A level is F, S or M with
            // digits, or VFR. ABC/N045F350 has only three knot digits, so nothing is split and the
            // token comes back unchanged. A token made only of groups, such as N0120VFR or M0350,
            // strips to an empty string, while a bare VFR keeps VFR as its Ident.
            var handler = new AtcElementHandlerSpeedAltitude();
            Assert.Equal(speed, handler.ExtractSpeedComponent(token));
            Assert.Equal(altitude, handler.ExtractAltitudeComponent(token));
            Assert.Equal(stripped, handler.RemoveSpeedAltitude(token));
        }

        [Fact]
        public void FlightRuleAndStayHandlers_MarkTheLastPointAndCheckTheirPlace()
        {
            var graph = NewGraph();
            graph.AddNextStep(At("ABC", 50, 0));
            var elements = Elements("VFR", "ABC", "VFR", "STAY1/0130", "STAY1/13", "IFR/N0450F350");
            elements[1].Type = AtcElementType.Point;
            var rule = new AtcElementHandlerFlightRule();
            var stay = new AtcElementHandlerStay();

            // The first VFR has no point before it, so it fails. The second VFR follows ABC and
            // writes its rule onto the last graph point, and STAY1/0130 then writes its stay info
            // onto the same point.
            Assert.Equal(HandlingStatus.Failed, rule.Handle(elements[0], graph).Status);
            Assert.Equal(HandlingStatus.FullySuccessful, rule.Handle(elements[2], graph).Status);
            Assert.Equal(HandlingStatus.FullySuccessful, stay.Handle(elements[3], graph).Status);
            var point = graph.Nodes[0].Value;
            Assert.Equal("VFR", point.FlightRule);
            Assert.Equal("STAY1/0130", point.StayInfo);

            // STAY1/13 is refused. Its Type is then set to Point so that IFR/N0450F350 has a point
            // before it, and that token is still refused.
            Assert.Equal(HandlingStatus.Failed, stay.Handle(elements[4], graph).Status);
            elements[4].Type = AtcElementType.Point;
            Assert.Equal(HandlingStatus.Failed, rule.Handle(elements[5], graph).Status);
        }

        [Fact]
        public void FinalRouteHandler_CarriesSpeedAndLevelAndSumsDistances()
        {
            var points = new List<RoutePoint>
            {
                At("EDDF", 50, 0), At("ABC", 50, 1), At("DEF", 51, 1), At("GHI", 52, 1), At("JKL", 53, 1), At("EGLL", 53, 2)
            };
            points[0].ATCSource = "EDDF";
            points[1].ATCSource = "ABC";
            points[2].ATCSource = "DEF/N0460F370";
            points[3].ATCSource = "GHI/N0120VFR";
            points[4].ATCSource = "JKL";
            points[5].ATCSource = "EGLL";
            // The points run north along 1E and then east to EGLL. ComposeFinalRoute starts from
            // N0450 F350 and carries speed and level forward until an ATCSource suffix changes
            // them. DEF switches to N0460F370. GHI's N0120VFR sets speed N0120 with an empty level
            // and rule VFR, which JKL keeps, and the destination gets no speed or level.
            var handler = new FinalRouteHandler(new AtcElementHandlerSpeedAltitude());

            var route = new AtcProfileChecker().CheckProfile(handler.ComposeFinalRoute(points, "N0450", "F350"));

            Assert.Equal(new[] { "N0450", "N0450", "N0460", "N0120", "N0120", "" }, route.Select(p => p.Speed));
            Assert.Equal(new[] { "F350", "F350", "F370", "", "", "" }, route.Select(p => p.Altitude));
            Assert.Equal("VFR", route[3].FlightRule);
            // one degree of latitude is 60.04 NM on the 3440.065 NM sphere
            Assert.Equal(60.04, route[2].DistanceFromPreviousPoint, 2);
            // The accumulated distance at the last point equals the sum of all leg distances.
            Assert.Equal(route.Sum(p => p.DistanceFromPreviousPoint), route[5].AccumulatedDistance, 6);
        }

        [Fact]
        public void FinalRouteHandler_AddsDctBetweenTwoPointsAndAfterARule()
        {
            var elements = Elements("ABC", "DEF", "IFR", "GHI", "UL9", "JKL");
            var types = new[] { AtcElementType.Point, AtcElementType.Point, AtcElementType.Rule, AtcElementType.Point, AtcElementType.Airway, AtcElementType.Point };
            for (int i = 0; i < types.Length; i++) elements[i].Type = types[i];

            // A DCT is inserted between two consecutive points (ABC DEF) and between a rule and a
            // point (IFR GHI). None is inserted between a point and a rule, or around an airway.
            var filed = new FinalRouteHandler(new AtcElementHandlerSpeedAltitude()).AddMissingDirects(elements);
            Assert.Equal("ABC DCT DEF IFR DCT GHI UL9 JKL", string.Join(" ", filed));
        }

        [Fact]
        public void RoutePoint_PrintsConnectionSpeedLevelAndLimits()
        {
            // The constructor takes the level before the speed. ToString shows the connection, the
            // ATC text, an empty CT, the FL000-660 limits and the stay info.
            var point = new RoutePoint(At("ABC", 50, 1), PointSource.Waypoint, "ABC/N0450F350", "F350", "N0450", "DCT") { StayInfo = "STAY1/0130" };
            Assert.Equal("DCT -> ABC/N0450F350 (ATC=ABC/N0450F350, CT=), FL000-660, STAY1/0130", point.ToString());
        }
    }
}
