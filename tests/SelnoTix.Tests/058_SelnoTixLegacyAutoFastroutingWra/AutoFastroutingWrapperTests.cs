/*
 * Checks the wrapper's converters in both directions. FastroutingToAutorouteConverter turns a
 * Fastrouting start request, a found engine route and an engine start item into wrapper objects.
 * AutorouteToFastroutingConverter turns a wrapper route back into an engine route, framed by a
 * departure and a destination airport. The tests share two fixed airports and build route points
 * through PathCalculatorTests.Pt, so every expected number comes from values set up in the same
 * test.
 */
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Legacy.AutoFastroutingWrapper;
using SelnoTix.Legacy.AutoFastroutingWrapper.Converter.AutorouteToFastrouting;
using SelnoTix.Legacy.AutoFastroutingWrapper.Converter.FastroutingToAutoroute;
using SelnoTix.Legacy.Navigation;
using SelnoTix.Legacy.NavItems;
using Xunit;
using Engine = SelnoTix.Legacy.AutorouteClasses;
using Fastrouting = AutorouteClasses;

namespace SelnoTix.Tests.AutoFastroutingWrapper
{
    // The wrapper's conversions between Fastrouting's request (AutorouteClasses), the route the engine
    // finds (SelnoTix.Legacy.AutorouteClasses) and its own wrapper objects.
    public class AutoFastroutingWrapperTests
    {
        /// <summary>
        /// Two airports reused as departure and destination. Their positions are what the
        /// converters must carry through, for example EDDB's latitude 52.36 in the request test.
        /// </summary>
        private static readonly clsAPT Eddf = new clsAPT(new clsPosition(50.03, 8.57), "EDDF"), Eddb = new clsAPT(new clsPosition(52.36, 13.5), "EDDB");

        // Fastrouting's request becomes the wrapper input, the wind method kept.
        [Fact]
        public void RequestBecomesWrapperInput()
        {
            // Only some of these constructor arguments are read back: the connection string, the
            // destination airport and the calculation method, plus ForceUsingOTS coming out true.
            var data = new Fastrouting.clsAutorouteStartData("Data Source=127.0.0.1", Eddf, Eddb, Fastrouting.AutorouteCalcMethod.CALVELIA, 450, false, true)
            {
                DepartureItemId = 17
            };
            data.AvoidFIR = "LKAA";
            // The test reads DepartureItemId through a cast to AutoFastroutingWrapperInput, so the
            // converter is expected to return that concrete type.
            var input = FastroutingToAutorouteConverter.ConvertAutorouteStartData(data);
            Assert.Equal(WrapperCalculationMethod.CALVELIA, input.CalculationMethod);
            Assert.Equal("EDDB", input.DestinationAirportIcaoIdentifier);
            // Latitude is compared to two decimal places, so 52.36 must survive the conversion
            // unchanged at that precision.
            Assert.Equal(52.36, input.DestinationAirportLatitude, 2);
            Assert.Equal(17, ((SelnoTix.Legacy.AutoFastroutingWrapper.Converter.AutoFastroutingWrapperInput)input).DepartureItemId);
            // No from-point was given, and the identifier is expected as an empty string rather
            // than null.
            Assert.Equal("", input.FromPointIdentifier);
            Assert.True(input.ForceUsingOTS);
            Assert.Equal("Data Source=127.0.0.1", input.NavDataConnectionString);
        }

        // A found route becomes the wrapper route and back a Fastrouting route, which starts with a
        // direct leg from the departure airport.
        [Fact]
        public void FoundRouteRoundTrip()
        {
            // Three points joined by two legs: AAA to BBB on an airway and BBB to CCC on a NAT.
            // The leg values 63 and 240 add up to the 303 that is passed to the route.
            var a = PathCalculation.PathCalculatorTests.Pt(1, "AAA", 50.5, 9.0);
            var b = PathCalculation.PathCalculatorTests.Pt(2, "BBB", 51.0, 10.5);
            var c = PathCalculation.PathCalculatorTests.Pt(3, "CCC", 55.0, 10.5);
            var legs = new List<Engine.clsAutoRouteSegment>
            {
                new Engine.clsAutoRouteSegment(a, b, 63, Engine.AutorouteCalcMethod.Distance, 350, 350, Engine.ASType.Airway) { Airway = "UL1" },
                new Engine.clsAutoRouteSegment(b, c, 240, Engine.AutorouteCalcMethod.Distance, 350, 350, Engine.ASType.NAT) { Airway = "NAT A" },
            };
            var found = new Engine.clsRoute(Eddf, "AAA", legs, Eddb, 303, new List<Engine.clsAutoRouteSegment>(), false, "");

            var wrapped = FastroutingToAutorouteConverter.ConvertRoute(found);
            // Each wrapper segment's identifier joins its start and end point identifiers with a
            // hyphen, so the first leg becomes AAA-BBB.
            Assert.Equal(new[] { "AAA-BBB", "BBB-CCC" }, wrapped.RouteSegments.Select(s => s.Identifier));
            // The engine's ASType.NAT on the second leg maps to AutorouteSegmentType.NAT.
            Assert.Equal(AutorouteSegmentType.NAT, wrapped.RouteSegments[1].SegmentType);
            Assert.Equal("EDDB", wrapped.DestinationAirportIcaoCode);

            // Converting back prepends a leg from the departure airport to the first point. The
            // two wrapper segments become three start ids, EDDF, AAA and BBB, and the NAT leg
            // moves from index 1 to index 2.
            var back = AutorouteToFastroutingConverter.ConvertToFastroutingRoute(Eddf, wrapped, Eddb);
            Assert.Equal(new[] { "EDDF", "AAA", "BBB" }, back.RouteSegments.Select(s => s.StartId));
            Assert.Equal("DCT", back.RouteSegments[0].Airway);
            // The prepended DCT leg's distance is the great-circle distance from EDDF's position
            // to AAA at (50.5, 9.0), compared to three decimals.
            Assert.Equal(Eddf.Position.GCDistanceTo(new clsPosition(50.5, 9.0)), back.RouteSegments[0].Dist, 3);
            Assert.Equal(Engine.ASType.NAT, back.RouteSegments[2].Type);
        }

        // A route that failed carries only its error text.
        [Fact]
        public void FailedRouteKeepsOnlyItsError()
        {
            // The route is built with nothing but ErrorString set.
            var wrapped = FastroutingToAutorouteConverter.ConvertRoute(new Engine.clsRoute { ErrorString = "no route" });
            Assert.Equal("no route", wrapped.ErrorString);
            // RouteSegments is null, not an empty list, so a failed route's segments cannot be
            // walked without a null check.
            Assert.Null(wrapped.RouteSegments);
        }

        // Only a point the user picked carries its identifier and position to the wrapper.
        [Fact]
        public void StartItemsOfUserPoints()
        {
            // The same point is wrapped twice, and only the item type differs between the two.
            var point = PathCalculation.PathCalculatorTests.Pt(9, "USR01", 51.5, 7.5);
            // As a UserAirspacePoint, the item carries its identifier and latitude into the
            // wrapper.
            var picked = FastroutingToAutorouteConverter.ConvertAutorouteStartItem(new Engine.AutorouteStartItem(point) { Type = Engine.AutorouteItemType.UserAirspacePoint });
            Assert.Equal("USR01", picked.Identifier);
            Assert.Equal(51.5, picked.Latitude, 3);
            // As a Waypoint, the item carries only its PointId, 9 here, and its identifier stays
            // null.
            var navaid = FastroutingToAutorouteConverter.ConvertAutorouteStartItem(new Engine.AutorouteStartItem(point) { Type = Engine.AutorouteItemType.Waypoint });
            Assert.Equal(9, navaid.PointId);
            Assert.Null(navaid.Identifier);
        }
    }
}
