/*
 * Tests the ATC route resolver manager over a navigation look-up service on the Nav2 data set.
 * Route strings resolve into typed points with FIRs, connections and a rounded distance, and an
 * unknown element or a missing look-up fails with an error. The tests also cover the manager's
 * questions about airways, waypoints and STARs, the editor helper's suggestions, the FIRs along a
 * resolved route, and the converter's typing of points and mapping of SID/STAR strategies. Only
 * the FIR test installs the Nav2 data set around its calls.
 */
using System.Linq;
using SelnoTix.Business.Logic.Aviation.Route.ATCRouteResolver;
using SelnoTix.Business.Logic.Aviation.Route.Converter;
using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.NavigationDataManager;
using SelnoTix.Utility.AtcRouteResolver.Contract;
using Xunit;

namespace SelnoTix.Tests.AviationRoute
{
    /// <summary>135's resolver manager over 129's look-up service on the NAV2 data set of <see cref="Nav2"/>.</summary>
    [Collection(Installation.Collection)]
    public class ATCRouteResolverManagerTests
    {
        /// <summary>
        /// Each read of this property builds a new manager over a new look-up service, so no test
        /// sees another test's manager.
        /// </summary>
        private static ATCRouteResolverManager Manager => new ATCRouteResolverManager(new NavLookup.NavLookupService(Nav2.ConnectionString));

        [Fact]
        public void ResolvesARouteIntoTypedPointsAndItsDistance()
        {
            // The fifth argument is passed as null here and left out at 142; either way the route
            // resolves.
            IATCRouteResolverResult result = Manager.ResolveAtcRoute("EDDF", "EDDM", "ANEKI UL975 TABUM", 350, null);
            Assert.True(result.ResolveSuccess, result.ResolveError);
            var points = result.ResolvedRoute.Route;
            Assert.Equal(new[] { "EDDF", "ANEKI", "TABUM", "EDDM" }, points.Select(p => p.Identifier));
            Assert.Equal(NavPointType.Airport, points[0].Type);
            Assert.Equal("EDMM", points[2].FIR);
            // The expected distance is the sum of the legs between consecutive points, three legs
            // for the four points here, compared after rounding to whole nautical miles.
            double expected = Enumerable.Range(1, points.Count - 1).Sum(i => points[i - 1].GetDistanceNm(points[i]));
            Assert.Equal(System.Math.Round(expected, 0), result.RouteDistance);
        }

        // The airway's points are typed by the look-up, and a route into a STAR resolves with no runway given.
        [Fact]
        public void ARouteAlongAnAirwayIntoAStar()
        {
            // Between FFM and TABUM the airway adds ANEKI as a point, while the STAR MIQ1A adds no
            // point and is kept as the destination's connection from the previous point.
            IATCRouteResolverResult result = Manager.ResolveAtcRoute("EDDF", "EDDM", "FFM UL975 TABUM MIQ1A", 350);
            Assert.True(result.ResolveSuccess, result.ResolveError);
            var points = result.ResolvedRoute.Route;
            Assert.Equal(new[] { "EDDF", "FFM", "ANEKI", "TABUM", "EDDM" }, points.Select(p => p.Identifier));
            Assert.Equal(NavPointType.Waypoint, points[2].Type);
            Assert.Equal("MIQ1A", points[4].ConnectionFromPrevious);
        }

        [Fact]
        public void AnUnknownElementFailsWithItsError()
        {
            // The error names the unknown element, and ATCRouteError carries the same text as
            // ResolveError.
            IATCRouteResolverResult result = Manager.ResolveAtcRoute("EDDF", "EDDM", "ANEKI XQZ99 TABUM", 350, null);
            Assert.False(result.ResolveSuccess);
            Assert.Contains("XQZ99", result.ResolveError);
            Assert.Equal(result.ResolveError, result.ATCRouteError);
            // A manager built with a null look-up returns a failed result with this message rather
            // than throwing.
            Assert.Equal("No NavLookup defined!", new ATCRouteResolverManager(null).ResolveAtcRoute("EDDF", "EDDM", "ANEKI", 350, null).ResolveError);
        }

        [Fact]
        public void QuestionsAboutTheRouteNetwork()
        {
            var manager = Manager;
            Assert.True(manager.IsAirway("UL975"));
            // The airway's waypoints come back in order along the airway.
            Assert.Equal(new[] { "FFM", "ANEKI", "TABUM", "MIQ" }, manager.GetWaypointsOnAirway("UL975"));
            Assert.Contains("UL975", manager.GetAirwaysWithWaypoint("TABUM"));
            Assert.True(manager.IsWaypoint("ANEKI"));
            Assert.True(manager.IsSTAR("MIQ1A", "EDDM"));
            // A STAR is checked against its airport, and ANEK1A is not a STAR of EDDF.
            Assert.False(manager.IsSTAR("ANEK1A", "EDDF"));
        }

        [Fact]
        public void TheEditorHelperSuggestsTheNextElementsFromTheNetwork()
        {
            // Given a manager, the helper is valid; the trailing space in the text asks for what
            // may follow ANEKI.
            var helper = new SelnoTix.Business.Logic.Aviation.Route.ATCRouteStringHelper(Manager, "EDDF", "EDDM", 350, null);
            Assert.True(helper.IsValid);
            Assert.Contains("UL975", helper.LookupPredictions("ANEKI "));
        }

        [Fact]
        public void TheFirsAlongTheRoute()
        {
            // The FIR list is asked with this installation open and for Nav2.ValidTime, and it
            // lists the FIRs in route order.
            using (var installation = Nav2.Install())
            {
                var manager = Manager;
                var result = manager.ResolveAtcRoute("EDDF", "EDDM", "ANEKI UL975 TABUM", 350, null);
                Assert.Equal(new[] { "EDGG", "EDMM" }, manager.GetFirListFromResolvedRoute(Nav2.ValidTime, result).Select(f => f.AirspaceIdentifier));
            }
        }

        [Fact]
        public void UnknownPointsTakeTheirTypeFromTheLookup()
        {
            // A point given as Unknown takes its type from the look-up, so FFM becomes a Fix here.
            var route = ATCRouteConverter.ConvertATCRoute(new[] { new RoutePoint { Identifier = "FFM", Type = PointType.Unknown, Latitude = 50, Longitude = 8.6 } },
                new NavLookup.NavLookupService(Nav2.ConnectionString));
            Assert.Equal(NavPointType.Fix, route.Route.Single().Type);
            // The route-entity strategies map onto the contract's: Longest stays Longest and
            // Default becomes Homebrew.
            var info = ATCRouteConverter.GetSidStarInfo(new SelnoTix.Business.Logic.Aviation.Route.RouteEntities.SidStarInfo { SIDIdentifier = "ANEK1A", SidStrategy = SelnoTix.Business.Logic.Aviation.Route.RouteEntities.SidStarStrategyType.Longest, StarStrategy = SelnoTix.Business.Logic.Aviation.Route.RouteEntities.SidStarStrategyType.Default });
            Assert.Equal("ANEK1A", info.SID);
            Assert.Equal(SelnoTix.Utility.AtcRouteResolver.Contract.SidStarStrategyType.Longest, info.SidStrategey);
            Assert.Equal(SelnoTix.Utility.AtcRouteResolver.Contract.SidStarStrategyType.Homebrew, info.StarStrategy);
        }
    }
}
