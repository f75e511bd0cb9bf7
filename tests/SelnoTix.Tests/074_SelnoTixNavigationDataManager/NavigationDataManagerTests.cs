/*
 * Checks NavigationDataHelper's queries against the NAV2 data set that Nav2 provides. The tests
 * cover lookup per connection, airports, airways and their CDR segments, points and map items,
 * user waypoints, NAT and SRS routes, STARs and flight level parsing. Every test goes through the
 * Helper property, so all of them share one helper object and whatever it keeps between calls. The
 * class sits in the Installation collection, so xUnit runs it one test at a time with the other
 * classes in that collection.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Legacy.MapItems;
using SelnoTix.Legacy.Navigation;
using SelnoTix.Legacy.NavItems;
using SelnoTix.NavigationDataManager;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Tests.DomainASLocation;
using Xunit;

namespace SelnoTix.Tests.NavigationDataManager
{
    /// <summary>074's jobs on the NAV2 data set of <see cref="Nav2"/>, through NavigationDataHelper as 021, 120 and 143 call it.</summary>
    [Collection(Installation.Collection)]
    public class NavigationDataManagerTests
    {
        /// <summary>
        /// Calls Instance on every access. The first test proves the same object comes back, so
        /// user waypoints set in one test stay visible to later ones.
        /// </summary>
        private static NavigationDataHelper Helper => NavigationDataHelper.Instance(Nav2.ConnectionString);

        [Fact]
        public void OneHelperAndManagerPerConnection_AndTheDataSetValidAtATime()
        {
            // Assert.Same checks reference identity, so a second call for the same connection
            // string must not build a new helper.
            Assert.Same(Helper, NavigationDataHelper.Instance(Nav2.ConnectionString));
            using (var installation = Nav2.Install())
            {
                // The lookup by Nav2.ValidTime must resolve to this data set's connection and give
                // the very manager found by connection string.
                Assert.Same(NavigationDataManagerAccessor.Instance(Nav2.ConnectionString), NavigationDataManagerAccessor.Instance(Nav2.ValidTime, true));
                // data set 1 (January) points at a server that the test never starts: asked only by time
                Assert.NotEqual(Nav2.ConnectionString, SelnoTix.Domain.ASNAV.NAVDataHelper.GetLatestValidNAV2ConnectionString(new DateTime(2024, 2, 1), true));
            }
        }

        [Fact]
        public void FindApt_ConvertsTheNav2Airport()
        {
            clsAPT apt = Helper.FindApt("EDDF");
            Assert.Equal("FRA", apt.Iata);
            Assert.Equal(50.033, apt.Position.Latitude, 3);
            Assert.Equal(13000, apt.RwyL);
            // An unknown ICAO code yields null rather than an exception.
            Assert.Null(Helper.FindApt("XXXX"));
        }

        [Fact]
        public void FindAWY_GivesTheSegmentsBetweenTwoPoints_ForwardAndReversed()
        {
            // The cut includes both end points: from FFM to MIQ gives four points, with the two in
            // between.
            clsAirWay forward = Helper.FindAWY("UL975", "FFM", "MIQ", 350, false);
            Assert.Equal(new[] { "FFM", "ANEKI", "TABUM", "MIQ" }, forward.AwySegments.Select(s => s.PtId));
            // Asked from a later point back to an earlier one, the segments come in reverse order,
            // again with both ends.
            clsAirWay reverse = Helper.FindAWY("UL975", "TABUM", "FFM", 350, false);
            Assert.Equal(new[] { "TABUM", "ANEKI", "FFM" }, reverse.AwySegments.Select(s => s.PtId));
            Assert.True(Helper.IsAirway("UL975"));
            Assert.False(Helper.IsAirway("UL976"));
        }

        [Fact]
        public void TheCdrSegmentIsMarked_AndItsEntryIsActiveOnlyInItsPeriod()
        {
            clsAirWay airway = Helper.FindAirway("UL975", 350, false);
            // Only the second of the four segments carries the CDR flag.
            Assert.Equal(new[] { false, true, false, false }, airway.AwySegments.Select(s => s.CDR));
            // CDR entries are filtered by time: there is one at Nav2.ValidTime and none at a later
            // time outside its period.
            Assert.Single(Helper.GetCDRItems(Nav2.ValidTime));
            Assert.Empty(Helper.GetCDRItems(new DateTime(2024, 4, 1)));
        }

        [Fact]
        public void PointsById_ByPosition_AndAsMapItems()
        {
            Assert.Equal("ANEKI", Helper.LoadPointFromSQL(10).Identifier);
            // Id 0 finds no row and gives null.
            Assert.Null(Helper.LoadPointFromSQL(0));
            // The identifier is resolved near the given position, so the closest of any same-named
            // waypoints is taken.
            Assert.Equal("TABUM", Helper.FindClosestWaypoint("TABUM", new clsPosition(49, 10)).Identifier);
            clsMapItem vor = Helper.FindFirstNavMapItemFromNAV2("FFM");
            Assert.Equal(50.054, vor.Position.Latitude, 3);
            Assert.True(NavigationDataHelper.IsEnrouteNavaid(Helper.LoadPointFromSQL(12)));
        }

        [Fact]
        public void UserWaypoints_AreKeptPerAccount_AndTakeTheFirOfTheNearestNavaid()
        {
            var point = new EPoint(-1, 49.9, 8.95, "", "", "UWP1", "", "", "", "UWP1");
            Helper.SetUserWaypoints("ACC74", new List<IUserWaypoint> { new EUserWaypoint(point, "U", 6) });
            Assert.Equal("UWP1", Helper.UserdefinedWaypoints["ACC74"].Single().Identifier);
            clsMapItem item = Helper.CreateUserDefinedWaypoint("MYWP", new clsPosition(49.9, 8.95));
            // The FIR is not passed in; the helper derives it from the position, which gives EDGG
            // here.
            Assert.Equal("EDGG", ((clsUDWP)item.Item).FIR);
        }

        [Fact]
        public void ProcessNAT_ResolvesTheTrackPointsIntoAnMnpsRoute()
        {
            var nat = new clsNATData("A ANEKI TABUM");
            List<clsSRSData> routes = Helper.ProcessNAT(Helper.FindApt("EDDF"), Helper.FindApt("EDDM"), new List<clsNATData> { nat }, 350, false, null, null);
            clsSRSData route = Assert.Single(routes);
            Assert.True(route.IsMNPSTrack);
            // ProcessNAT fills the NATPoints of the track object passed in, so its second point
            // now carries a FIR.
            Assert.Equal("EDMM", nat.NATPoints[1].FIR);
            // The route holds the two track points.
            Assert.Equal(2, route.SRSPoints.Count);
        }

        [Fact]
        public void SrsRoutesOfTheCityPair_WithinTheirLevels()
        {
            clsSRSData srs = Assert.Single(Helper.GetSRSItems(Helper.FindApt("EDDF"), Helper.FindApt("EDDM"), 350));
            Assert.Equal(4, srs.SRSPoints.Count);
            // At level 480 the route is outside its levels and drops out.
            Assert.Empty(Helper.GetSRSItems(Helper.FindApt("EDDF"), Helper.FindApt("EDDM"), 480));
            // Swapping departure and destination finds nothing, so the city pair is directional.
            Assert.Empty(Helper.GetSRSItems(Helper.FindApt("EDDM"), Helper.FindApt("EDDF"), 350));
        }

        [Fact]
        public void StarsOfTheAirport()
        {
            Assert.Equal("MIQ1A", Assert.Single(Helper.GetSTARsForAirport("EDDM")).Identifier);
        }

        /// <summary>
        /// Feet are read in hundreds, so 35000 becomes 350. UNLTD maps to 999, empty text succeeds
        /// with 0, and non-numeric text fails.
        /// </summary>
        [Theory]
        [InlineData("FL350", true, 350)]
        [InlineData("35000", true, 350)]
        [InlineData("UNLTD", true, 999)]
        [InlineData("", true, 0)]
        [InlineData("high", false, 0)]
        public void FlightLevelTexts(string text, bool ok, int level)
        {
            // The out value is 0 whenever parsing fails.
            Assert.Equal(ok, NavigationDataHelper.TryGetFlightlevelAsInteger(text, out int result));
            Assert.Equal(level, result);
        }
    }
}
