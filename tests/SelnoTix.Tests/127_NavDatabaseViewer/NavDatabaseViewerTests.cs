/*
 * Runs one integration test against the NAV2 data set that Nav2.Install puts in place. It takes
 * the most recent valid data set for Nav2.ValidTime and opens that cycle's repository. It then
 * checks a SID at EDDF, finds the airway crossing two points and checks the direction marker of a
 * TransmissionLink. Every look-up stays inside the using block, so the installation is still in
 * place for all of them.
 */
using System.Linq;
using ASConfiguration;
using NavDatabaseViewer;
using SelnoTix.Domain.ASRoute;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.NavigationDataManager;
using Telerik.Windows.Controls.Map;
using Xunit;

namespace SelnoTix.Tests.NavDatabaseViewer
{
    [Collection(Installation.Collection)]
    public class NavDatabaseViewerTests
    {
        // The chosen data set's repository; a SID's path from its runway to the enroute point;
        // the airways through two points and the arrow of a segment half way along it.
        [Fact]
        public void TheChosenCycleShowsProceduresAndAirways()
        {
            using (Nav2.Install())
            {
                var cycle = EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data().GetMostRecentValidNAVDataSet(Nav2.ValidTime, false);
                var repository = NavigationDataManagerAccessor.Instance(cycle).Repository;

                var frankfurt = repository.Airports.Single(a => a.Identifier == "EDDF");
                ESIDSTAR sid = repository.GetSIDListForAirport(frankfurt).Single();
                var wrapper = Assert.Single(SIDSTARUIWrapper.GetSidStarUIWrapperList(sid, sid.RunwayConnections.Single(), false));
                Assert.Equal(new[] { "RW25C", "FFM", "ANEKI" }, wrapper.Path.Points.Select(p => p.Identifier));
                Assert.Equal("ANEKI", wrapper.EnrouteTransitionPointIdentifier);

                var points = repository.Airways.SelectMany(a => a.Segments).SelectMany(s => new[] { s.From, s.To }).ToList();
                var ffm = points.First(p => p.Identifier == "FFM");
                var tabum = points.First(p => p.Identifier == "TABUM");
                Assert.Equal("UL975", repository.Airways.Single(a => a.DoesAirwayCrossBothWaypoints(ffm, tabum)).Identifier);

                // The two locations differ only in longitude, so the asserts expect the midpoint
                // (0, 5) and an angle of -90 degrees, each to six decimals.
                var link = new TransmissionLink(new Location(0, 10), new Location(0, 0));
                Assert.Equal(0, link.DirectionLocation.Latitude, 6);
                Assert.Equal(5, link.DirectionLocation.Longitude, 6);
                Assert.Equal(-90, link.DirectionAngle, 6);
            }
        }
    }
}
