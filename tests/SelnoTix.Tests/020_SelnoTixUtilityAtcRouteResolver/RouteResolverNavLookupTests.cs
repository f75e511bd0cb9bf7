/*
 * Runs RouteResolver over NavLookupService on the Nav2 connection string. A route with SID and
 * STAR names comes back as a ResolveSuccess whose first and last points are the airports and which
 * contains the procedure points. An unknown destination comes back as a ResolveFailure value
 * instead of an exception.
 */
using System.Linq;
using SelnoTix.Tests.NavigationDataManager;
using SelnoTix.Utility.AtcRouteResolver;
using SelnoTix.Utility.AtcRouteResolver.Contract;
using Xunit;

namespace SelnoTix.Tests.AtcRouteResolver
{
    /// <summary>RouteResolver with 129's NavLookupService on the NAV2 data set of <see cref="Nav2"/>, as 135 joins them.</summary>
    public class RouteResolverNavLookupTests
    {
        [Fact]
        public void ResolvesSidAirwayAndStarIntoTheirPoints()
        {
            var resolver = new RouteResolver(new NavLookup.NavLookupService(Nav2.ConnectionString));
            // Assert.IsType fails unless the result is exactly a ResolveSuccess, and returns it
            // typed so that Route can be read. The Longest strategy is used for both SID and STAR.
            var result = Assert.IsType<ResolveSuccess>(resolver.ResolveAtcRoute("EDDF", "EDDM", "ANEK1A ANEKI UL975 TABUM MIQ1A",
                new SidStarInfo { SidStrategey = SidStarStrategyType.Longest, StarStrategy = SidStarStrategyType.Longest }));
            var ids = result.Route.Select(p => p.Identifier).ToList();
            Assert.Equal("EDDF", ids.First());
            Assert.Equal("EDDM", ids.Last());
            Assert.Contains("FFM", ids);
            Assert.Contains("MIQ", ids);
            Assert.True(ids.IndexOf("ANEKI") < ids.IndexOf("TABUM"));
        }

        [Fact]
        public void AnUnknownAirportFails()
        {
            var resolver = new RouteResolver(new NavLookup.NavLookupService(Nav2.ConnectionString));
            // The unknown destination QQQQ comes back as a returned ResolveFailure; nothing is
            // thrown.
            Assert.IsType<ResolveFailure>(resolver.ResolveAtcRoute("EDDF", "QQQQ", "ANEKI UL975 TABUM"));
        }
    }
}
