/*
 * Runs ATCRouteResolver end to end over NavLookupServiceLegacy on the Nav2 data set. The data set
 * is installed only for the test's duration, and the Installation collection keeps the tests that
 * install data from running in parallel. The test checks the resolved point order, one coordinate,
 * the fixed route text, an unknown airway throwing ATCRouteException, and that SID and STAR names
 * expand into points on either side of the en-route part.
 */
using System.Linq;
using SelnoTix.Domain.OceanicTrackParser;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.NavigationDataManager;
using SelnoTix.Utility;
using SelnoTix.Utility.ATCRoute;
using Xunit;

namespace SelnoTix.Tests.ATCRoute
{
    /// <summary>019's resolver over 130's legacy look-up (129's service) on an installation whose NAV2 data set is <see cref="Nav2"/>.</summary>
    [Collection(Installation.Collection)]
    public class ATCRouteResolverNavLookupTests
    {
        [Fact]
        public void ResolvesTheRouteIntoPointsAndItsFixedText()
        {
            // Nav2.Install returns a disposable, so the installed data set lasts only for this
            // block.
            using (Nav2.Install())
            {
                var resolver = new ATCRouteResolver(new NavLookupServiceLegacy(Nav2.ValidTime));
                var route = resolver.ResolveATCRoute("EDDF", "EDDM", "ANEKI UL975 TABUM");
                Assert.Equal(new[] { "EDDF", "ANEKI", "TABUM", "EDDM" }, route.Route.Select(p => p.Identifier));
                // The point checked is TABUM at index 2, with its latitude compared to 6 decimal
                // places.
                Assert.Equal(49.5, route.Route.ElementAt(2).Lat, 6);
                Assert.Contains("ANEKI UL975 TABUM", route.FixedATCroute);
                Assert.Throws<ATCRouteException>(() => resolver.ResolveATCRoute("EDDF", "EDDM", "ANEKI XQZ99 TABUM"));

                // The SID and STAR are expanded into their points
                var withProcedures = resolver.ResolveATCRoute("EDDF", "EDDM", "ANEK1A ANEKI UL975 TABUM MIQ1A",
                    new SidStarInfo { SidStrategey = SidStarStrategyType.Longest, StarStrategy = SidStarStrategyType.Longest });
                var ids = withProcedures.Route.Select(p => p.Identifier).ToList();
                // The joined identifiers are passed as the assertion message, so a failure prints
                // the whole expanded route.
                Assert.True(ids.IndexOf("FFM") < ids.IndexOf("ANEKI") && ids.IndexOf("TABUM") < ids.IndexOf("MIQ"), string.Join(" ", ids));
            }
        }
    }
}
