using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.BusinessLogic.PathCalculator;
using SelnoTix.Legacy.AutorouteClasses;
using SelnoTix.Legacy.Navigation;
using SelnoTix.Legacy.NavItems;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using Xunit;

namespace SelnoTix.Tests.PathCalculation
{
    // The route optimiser on a small network: EDDF -> AAA, then UL1 (AAA-BBB-CCC) or the longer
    // UL2 (AAA-DDD-CCC); CCC lies within the arrival range of EDDB.
    public class PathCalculatorTests
    {
        internal static IPoint Pt(int id, string ident, double lat, double lon) =>
            new EPoint(id, lat, lon, "EDGG", "EDUU", ident, "ED", "", "", ident);

        private static readonly IPoint A = Pt(1, "AAA", 50.5, 9.0), B = Pt(2, "BBB", 51.0, 10.5),
            C = Pt(3, "CCC", 52.0, 12.8), D = Pt(4, "DDD", 50.6, 11.5);

        private static clsAutorouteStartData Network()
        {
            var data = new clsAutorouteStartData("Data Source=127.0.0.1", new clsAPT(new clsPosition(50.03, 8.57), "EDDF"),
                new clsAPT(new clsPosition(52.36, 13.5), "EDDB"), AutorouteCalcMethod.Distance, 450, false, false);
            data.EndPosition = data.DEST.Position;
            data.Flightlevel = 350;
            data.FromItemList.Add(new AutorouteDeparturePoint(A));
            foreach (var (from, to, awy) in new[] { (A, B, "UL1"), (B, C, "UL1"), (A, D, "UL2"), (D, C, "UL2") })
            {
                var seg = new clsAutoRouteSegment(from, to, AutorouteCalcMethod.Distance, 350, 350, ASType.Airway) { Airway = awy };
                data.AutoRouteSegments.Add(seg.Id, seg);
            }
            return data;
        }

        private static clsRoute Solve(clsAutorouteStartData data)
        {
            var calculator = new PathCalculator();
            calculator.Initialize(false, false);
            calculator.CreateRouteOptNetwork(data);
            return calculator.CreateRouteOptSolution(data);
        }

        // The solution refuses to run before Initialize.
        [Fact]
        public void SolutionNeedsInitialize()
        {
            var ex = Assert.Throws<Exception>(() => new PathCalculator().CreateRouteOptSolution(Network()));
            Assert.Contains("not initialized", ex.Message);
        }

        // The network gets one end segment from CCC to the destination.
        [Fact]
        public void NetworkAddsTheEndSegment()
        {
            var data = Network();
            var calculator = new PathCalculator();
            calculator.CreateRouteOptNetwork(data);
            Assert.Contains(data.AutoRouteSegments.Values, s => s.FromPoint.Identifier == "CCC" && s.ToPoint.Identifier == "EDDB");
            Assert.Contains(data.AutoRouteSegments.Values, s => s.FromPoint.Identifier == "EDDF" && s.ToPoint.Identifier == "AAA");
        }

        // The shortest route takes UL1; its distance is the great-circle sum of its legs.
        [Fact]
        public void ShortestRouteTakesTheShorterAirway()
        {
            var data = Network();
            var route = Solve(data);
            Assert.Equal("AAA BBB CCC EDDB", string.Join(" ", route.RouteSegments.Select(s => s.ToPoint.Identifier)));
            Assert.Equal("UL1", route.RouteSegments[1].Airway);
            PathCalculator.CalculateRouteDistance(data, route);
            double expected = new clsPosition(50.03, 8.57).GCDistanceTo(new clsPosition(50.5, 9.0)) + new clsPosition(50.5, 9.0).GCDistanceTo(new clsPosition(51.0, 10.5))
                + new clsPosition(51.0, 10.5).GCDistanceTo(new clsPosition(52.0, 12.8)) + new clsPosition(52.0, 12.8).GCDistanceTo(new clsPosition(52.36, 13.5));
            Assert.Equal(expected, route.RouteDistance, 1);
        }

        // A via point forces the detour over DDD.
        [Fact]
        public void ViaPointForcesTheDetour()
        {
            var data = Network();
            data.ViaList.Add(D);
            var route = Solve(data);
            Assert.Contains(route.RouteSegments, s => s.ToPoint.Identifier == "DDD");
            Assert.DoesNotContain(route.RouteSegments, s => s.ToPoint.Identifier == "BBB");
        }

        // A via that leads nowhere (AAA-EEE, no leg on) leaves the destination unreachable: no route, with the error.
        [Fact]
        public void DestinationUnreachableAfterTheVia()
        {
            var data = Network();
            IPoint e = Pt(5, "EEE", 51.5, 9.5);
            var seg = new clsAutoRouteSegment(A, e, AutorouteCalcMethod.Distance, 350, 350, ASType.Airway) { Airway = "UL3" };
            data.AutoRouteSegments.Add(seg.Id, seg);
            data.ViaList.Add(e);
            var route = Solve(data);
            Assert.False(route.Complete);
            Assert.Contains("unreachable", route.ErrorString);
        }

        // Forced onto each AUSOTS track in turn (DDD first, then BBB), the shortest of the routes is kept.
        [Fact]
        public void ForcedTracksKeepTheShortestRoute()
        {
            var data = Network();
            foreach (IPoint start in new[] { D, B })
                data.AUSOTSList.Add(new clsAUSOTSData { StartPoint = start, AUSOTSPoints = { new clsAUSOTSData.clsAUSOTSPoint(start.Identifier) } });
            var calculator = new PathCalculator();
            calculator.Initialize(true, false);
            calculator.CreateRouteOptNetwork(data);
            var route = calculator.CreateRouteOptSolution(data);
            Assert.Equal("AAA BBB CCC EDDB", string.Join(" ", route.RouteSegments.Select(s => s.ToPoint.Identifier)));
        }

        // Vias are ordered by the least accumulated distance from ADEP to DEST.
        [Fact]
        public void ViasOrderedByDistance()
        {
            var data = Network();
            var ordered = ViaCalculator.OrderViaListByAccumDist(data, new List<IPoint> { C, A, B });
            Assert.Equal(new[] { "AAA", "BBB", "CCC" }, ordered.Select(p => p.Identifier));
        }

        // Nodes get their own ids; an edge keeps its ends and weight.
        [Fact]
        public void GraphElements()
        {
            var n1 = new NodeInfo { Name = "AAA" };
            var n2 = new NodeInfo { Name = "BBB" };
            Assert.NotEqual(n1.Identifier, n2.Identifier);
            var edge = new EdgeInfo(n1, n2, 12.5) { Name = "AAA-BBB" };
            Assert.Same(n2, edge.To);
            Assert.Equal(12.5, edge.Weight);
        }
    }
}
