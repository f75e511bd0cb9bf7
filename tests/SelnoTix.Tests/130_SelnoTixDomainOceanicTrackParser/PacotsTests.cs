/*
 * Tests the PACOTS parser on two TDM messages, and the legacy look-up, each inside a Nav2
 * installation. Parsing yields tracks with their validity, route, RTS routes and remarks.
 * UpdatePointInfo then fills FIRs and point ids from the NAV2 data. The message and error strings
 * are built from the parsed track list.
 */
using System;
using System.Linq;
using SelnoTix.Domain.OceanicTrackParser;
using SelnoTix.Domain.OceanicTrackParser.Parsers;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.NavigationDataManager;
using SelnoTix.Utility.ATCRoute;
using Xunit;

namespace SelnoTix.Tests.OceanicTrackParser
{
    /// <summary>130's PACOTS parser and legacy look-up on an installation whose NAV2 data set is <see cref="Nav2"/>.</summary>
    [Collection(Installation.Collection)]
    public class PacotsTests
    {
        /// <summary>
        /// Track A is complete: a validity line, a route with a lat/long point, an RTS section with
        /// two routes and a remark. Track 2 has an unreadable time line, SOON, and an unknown
        /// point, NOWHERE, so it supplies the validation errors checked later.
        /// </summary>
        private const string Message =
            "(TDM TRK A 240301000001\r\n2403011200 2403012100\r\nANEKI 50N010E TABUM\r\nRTS/EDDF FFM ANEKI\r\nTABUM MIQ EDDM\r\nRMK/TEST TRACK)\r\n" +
            "(TDM TRK 2 240301000002\r\nSOON\r\nANEKI NOWHERE\r\nRMK/NONE)";

        [Fact]
        public void ParsesTheTracksAndResolvesTheirPoints()
        {
            using (Nav2.Install())
            {
                var parser = new PacotsParser(Nav2.ValidTime);
                var tracks = parser.ParsePacotsTracks(Message).ToList();
                var a = tracks.Single(t => t.Identifier.Identifier == "A");
                Assert.True(a.IsValid);
                // ValidTo comes from the second time on the validity line.
                Assert.Equal(new DateTime(2024, 3, 1, 21, 0, 0), a.Validity.ValidTo);
                Assert.Equal(new[] { "ANEKI", "50N010E", "TABUM" }, a.Route.RouteItems.Select(i => i.Identifier));
                Assert.Equal(new[] { "EDDF", "FFM", "ANEKI" }, a.PostRouteInfo.Routes[0].RouteItems.Select(i => i.Identifier));
                Assert.Equal("EDDF FFM ANEKI", a.PostRouteInfo.Routes[0].RouteString);
                Assert.Equal("TEST TRACK", a.PostRouteInfo.Remarks);
                Assert.Equal(50, a.Route.RouteItems[1].Position.Latitude, 6);

                parser.UpdatePointInfo(tracks);
                Assert.Equal("EDMM", a.Route.RouteItems[2].FIR);
                Assert.Equal(1, a.Route.RouteItems[0].PointId); // its Waypoint row

                // Ordering by TrackOrder and then reversing gives A before 2, so track 2 holds the
                // lower order, and its message comes first in the joined string.
                Assert.Equal(new[] { "A", "2" }, tracks.OrderBy(t => t.TrackOrder).Select(t => t.Identifier.Identifier).Reverse());
                Assert.StartsWith("(TDM TRK 2", PacotsParser.GetPacotsMessagesAsString(tracks));
                string errors = PacotsParser.GetPacotsValidationErrorsString(tracks);
                Assert.StartsWith("TRK 2 ", errors);
                Assert.Contains("NOWHERE", errors);
                Assert.Contains("SOON", errors);
            }
        }

        // The legacy nav look-up, with the user waypoints of the application's current user
        [Fact]
        public void TheLegacyLookupAnswersIn019sTypes()
        {
            using (Nav2.Install(userWaypoints: "MYWP1;ED;0;N49:55;E008:57;2;U;My point;;\r\n"))
            {
                var lookup = new NavLookupServiceLegacy(Nav2.ValidTime);
                Assert.Equal(NavPointType.Airport, lookup.GetAirport("EDDF").Type);
                Assert.Equal(49.9, lookup.GetNavPoint("ANEKI").Single().Lat, 6);
                Assert.True(lookup.IsAirway("UL975"));
                // one airway per directed portion, each with only its own points
                Assert.Equal(new[] { "FFM ANEKI TABUM MIQ", "MIQ TABUM ANEKI FFM" }, lookup.GetAirway("UL975").Select(a => string.Join(" ", a.Points.Select(p => p.Identifier))));
                Assert.True(lookup.IsUserDefinedWaypoint("MYWP1"));
                // E008:57 gives 8 + 57/60 = 8.95.
                Assert.Equal(8.95, lookup.GetUserDefinedWaypoint("MYWP1").Single().Lon, 6);
            }
        }
    }
}
