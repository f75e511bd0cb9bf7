/*
 * Checks how FlightRouteHelper handles ATC route text: splitting it into items, finding and
 * stripping DCT legs, and setting a STAY duration. It also checks that a company route list item's
 * stored file line can be read back through Route.LoadRoute. The constructor puts a new helper in
 * FlightRouteHelperLocator before each test, and the route-text test takes it back from there.
 */
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.ASRoute.FlightRouteController.FlightRouteHelper;
using Xunit;

namespace SelnoTix.Tests.DomainASRoute
{
    /// <summary>
    /// ATC route strings through the helper that the shell registers, and a company route
    /// line read by the legacy record.
    /// </summary>
    public class RouteTextTests
    {
        public RouteTextTests()
        {
            FlightRouteHelperLocator.Helper = new FlightRouteHelper();
        }

        [Fact]
        public void AtcStringIsSplitAndDirectLegsAreFound()
        {
            var helper = FlightRouteHelperLocator.Helper;

            // The lower-case "dct" comes back as the item "DCT". Four words give four items, from
            // DCT to MIQ.
            var items = helper.GetRouteItemsFromATCString("dct ANEKI UL975 MIQ");
            Assert.Equal(4, items.Count());
            Assert.Equal("DCT", items.First().ItemName);
            Assert.Equal("MIQ", items.Last().ItemName);
            Assert.True(helper.DoesAtcRouteStartWithDirectLeg("dct ANEKI"));
            Assert.True(helper.DoesAtcRouteEndWithDirectLeg("ANEKI DCT"));
            Assert.False(helper.DoesAtcRouteEndWithDirectLeg("ANEKI UL975 MIQ"));
            Assert.Equal("ANEKI UL975 MIQ", helper.RemoveDCTFromStartOfAtcRoute("DCT ANEKI UL975 MIQ"));
            // An existing duration is replaced (0045 becomes 0130), and a bare STAY1 gets "/0130"
            // added.
            Assert.Equal("ANEKI STAY1/0130 MIQ", FlightRouteHelper.SetStayDurationInATCRoute("ANEKI STAY1/0045 MIQ", "0130"));
            Assert.Equal("ANEKI STAY1/0130 MIQ", FlightRouteHelper.SetStayDurationInATCRoute("ANEKI STAY1 MIQ", "0130"));
        }

        [Fact]
        public void CompanyRouteLineIsReadIntoALegacyRoute()
        {
            var item = new ClsRouteListItem { Adep = "EDDF", Dest = "EDDM", RouteName = "FRAMUC", RouteType = "A", RouteVariant = "2", Flightlevel = "280", Route = "ANEKI UL975 MIQ", RouteUniqueId = "id-1" };

            // The item is written as a stored-route line and parsed back, so each field checked
            // below makes the round trip.
            var route = Route.LoadRoute(item.GetStoredRouteFileLine());

            Assert.Equal("EDDM", route.Dest);
            Assert.Equal("A", route.RouteType);
            Assert.Equal("2", route.RouteVariant);
            Assert.Equal("280", route.FL);
            Assert.Equal("ANEKI UL975 MIQ", route.ATCRoute);
            // A line holding only an airport identifier gives null rather than a route.
            Assert.Null(Route.LoadRoute("EDDF"));
        }
    }
}
