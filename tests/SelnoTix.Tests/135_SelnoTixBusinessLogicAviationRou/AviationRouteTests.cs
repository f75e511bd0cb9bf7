/*
 * Tests the route-string editor helper built without a resolver, the static Parsing functions for
 * speed and level groups, and the ERoutePoint and ResolvedATCRoutePoint entities. None of these
 * tests needs an installation or navigation data.
 */
using SelnoTix.Business.Logic.Aviation.Route;
using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;
using Xunit;

namespace SelnoTix.Tests.AviationRoute
{
    // The editor helper without a resolver; ATCRouteResolverManager over 129's NavLookupService
    // runs in ATCRouteResolverManagerTests.
    public class AviationRouteTests
    {
        /// <summary>
        /// A partial last word such as "UL" or "ul" is completed to the picked "UL9". A picked item
        /// whose first and last words match the text's last two is spliced in between them. Every
        /// case replaces the whole text.
        /// </summary>
        [Theory]
        [InlineData("EDDF ABC UL", "UL9", "EDDF ABC UL9")]
        [InlineData("EDDF ABC DEF", "ABC UL9 DEF", "EDDF ABC UL9 DEF")]
        [InlineData("EDDF ABC ul", "UL9", "EDDF ABC UL9")]
        public void GetUpdateAction_CompletesOrAppendsThePickedItem(string text, string item, string expected)
        {
            // The null first argument gives the helper no resolver, yet completing a picked item
            // still works.
            var helper = new ATCRouteStringHelper(null, "EDDF", "EGLL", 350, null);
            var update = helper.GetUpdateAction(text, item);
            Assert.Equal(expected, update.ResultingText);
            Assert.Equal(AtcStringUpdateAction.ReplaceAll, update.Action);
        }

        [Fact]
        public void Lookups_GiveNothingWithoutAResolver()
        {
            // Without a resolver the helper is invalid, predicts nothing and parses any route to
            // an empty string.
            var helper = new ATCRouteStringHelper(null, "EDDF", "EGLL", 350, null);
            Assert.False(helper.IsValid);
            Assert.Empty(helper.LookupPredictions("EDDF ABC"));
            Assert.Equal(string.Empty, helper.ParseRoute("ABC UL9 DEF"));
        }

        /// <summary>
        /// Only a speed and level group at the very start counts: the level follows a speed in
        /// knots (N), Mach (M) or km/h (K), and S levels are metric. A group later in the string,
        /// or VFR in place of a level, gives an empty string.
        /// </summary>
        [Theory]
        [InlineData("N0450F350 ABC UL9 DEF", "F350")]
        [InlineData("M082F370 ABC", "F370")]
        [InlineData("K0830S1130 ABC", "S1130")]
        [InlineData("ABC N0450F350", "")]
        [InlineData("N0450VFR ABC", "")]
        public void GetInitialFlightlevelFromATCString_ReadsTheLeadingGroup(string atc, string expected)
        {
            Assert.Equal(expected, Parsing.GetInitialFlightlevelFromATCString(atc));
        }

        [Fact]
        public void Parsing_StripsGroupsLineBreaksAndRepeatedLevels()
        {
            Assert.Equal("ABC UL9 DEF", Parsing.RemoveSpeedFlightlevelFromStartOfAtcString("N0450F350 ABC UL9 DEF"));
            Assert.Equal("ABC UL9 DEF", Parsing.RemoveAllSpeedFlightlevelFromAtcString("N0450F350 ABC UL9 N0460F370 DEF"));
            Assert.Equal("ABC UL9 DEF", Parsing.RemoveCRLFFromATCString(" ABC\r\nUL9  \n DEF "));
            // Only the F prefix is read, so "FL350" gives 0.
            Assert.Equal(350, Parsing.FlightlevelStringToInt("F350"));
            Assert.Equal(0, Parsing.FlightlevelStringToInt("FL350"));
            // S levels are in tens of metres: S1130 is FL370, and FL350 is S1066
            Assert.Equal(370, Parsing.GetFlightlevelFromAltitudeMeter(1130));
            // 35000 ft is 10668 m, so FL350 gives 1066, the fraction dropped.
            Assert.Equal(1066, Parsing.GetAltitudeMeters(350));
            // F360 is within 60 levels of F350 and goes; F420 and the switch to metric stay
            Assert.Equal("ABC DEF GHI/N0450F420 JKL/K0830S1280 MNO",
                Parsing.GetUniqueRoute("ABC/N0450F350 DEF/N0450F360 GHI/N0450F420 JKL/K0830S1280 MNO", "F350"));
        }

        [Fact]
        public void ERoutePoint_TakesNameFirAndAirwayFromTheWaypointInfo()
        {
            // Name takes all words but the last, FIR the second word and AirwayId the last; a
            // single word becomes the whole name.
            var point = new ERoutePoint { WaypointInfo = "ABC EDGG FIR UL9" };
            Assert.Equal("ABC EDGG FIR", point.Name);
            Assert.Equal("EDGG", point.FIR);
            Assert.Equal("UL9", point.AirwayId);
            Assert.Equal("XYZ", new ERoutePoint { WaypointInfo = "XYZ" }.Name);
        }

        [Fact]
        public void ResolvedATCRoutePoint_MeasuresInNauticalMilesAndClonesItsProperties()
        {
            var from = new ResolvedATCRoutePoint { Identifier = "ABC", Lat = 0, Lon = 0 };
            from.Properties["FL"] = 350;
            // One degree of longitude along the equator measures about 60.04 nm, compared to two
            // decimals, and a null target measures 0.
            Assert.Equal(60.04, from.GetDistanceNm(new ResolvedATCRoutePoint { Lat = 0, Lon = 1 }), 2);
            Assert.Equal(0, from.GetDistanceNm(null));

            // The clone has its own Properties, so removing FL from it leaves the original's
            // value.
            var clone = from.Clone();
            clone.Properties.Remove("FL");
            Assert.Equal(350, from.Properties["FL"]);
            Assert.Equal("ABC", clone.Identifier);
        }
    }
}
