using System;
using System.Linq;
using ASConfiguration;
using NavigationDatabaseEditor.ViewModel.Navaids;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.NavigationDataManager;
using Xunit;

namespace SelnoTix.Tests.NavDatabaseViewer
{
    [Collection(Installation.Collection)]
    public class NavaidItemTests
    {
        // A waypoint of the chosen cycle is listed with its FIR and its type spelt out, one line for each
        // position of the type code (type, utilization, reporting use).
        [Fact]
        public void WaypointsAreListedWithTheirTypeSpeltOut()
        {
            using (Nav2.Install())
            {
                var cycle = EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data().GetMostRecentValidNAVDataSet(Nav2.ValidTime, false);
                var repository = NavigationDataManagerAccessor.Instance(cycle).Repository;

                var aneki = new WaypointViewItem(repository.Waypoints.Values.Single(w => w.Identifier == "ANEKI"));
                Assert.Equal("EDGG", aneki.FIR);
                Assert.Equal("RNAV Waypoint", aneki.WaypointTypeText);
                Assert.Equal(string.Join(Environment.NewLine, "RNAV Waypoint", "Initial Approach Fix", "Published for Use in STAR"),
                    WaypointViewItem.GetWaypointTypeText("WIE"));
            }
        }
    }
}
